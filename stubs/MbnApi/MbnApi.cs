// Stand-in for MbnApi, the interop assembly of the Windows mobile broadband COM API: outside code,
// not to be had here. It holds the members that Mb3gCtrl calls, for a machine with no mobile
// broadband interface: GetInterfaces lists none, and the radio events are accepted and never fire.
using System;

namespace MbnApi
{
    public enum MBN_RADIO
    {
        MBN_RADIO_OFF = 0,
        MBN_RADIO_ON = 1
    }

    public interface IMbnInterface
    {
    }

    public interface IMbnRadio
    {
        MBN_RADIO SoftwareRadioState { get; }
        void SetSoftwareRadioState(MBN_RADIO radioState, out uint requestID);
    }

    public interface IMbnRadioEvents
    {
        void OnRadioStateChange(IMbnRadio newInterface);
        void OnSetSoftwareRadioStateComplete(IMbnRadio newInterface, uint requestID, int status);
    }

    public interface IMbnInterfaceManager
    {
        Array GetInterfaces();
    }

    public interface IConnectionPoint
    {
        void Advise(object pUnkSink, out uint pdwCookie);
    }

    public class MbnInterfaceManager : IMbnInterfaceManager
    {
        public Array GetInterfaces()
        {
            return new IMbnInterface[0];
        }

        public void FindConnectionPoint(ref Guid riid, out IConnectionPoint ppCP)
        {
            ppCP = new ConnectionPoint();
        }

        class ConnectionPoint : IConnectionPoint
        {
            public void Advise(object pUnkSink, out uint pdwCookie)
            {
                pdwCookie = 1;
            }
        }
    }
}
