/*
 * Reads and switches the software radio state of a mobile broadband device through the Windows
 * Mobile Broadband COM API, and reports changes to listeners. MbRadioState uses the first
 * interface from the interface manager and returns 0 for radio off, 1 for any other state, and 2
 * when any step throws. The on and off calls query it first, so the cached mbnRadio is fresh.
 * StartNotify registers a RadioEventsSink whose callbacks query the state again and raise Evt with
 * that code.
 */
using System;
using MbnApi;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace HkeyTray
{
    public class Mb3gCtrl
    {
        private MbnApi.MbnInterfaceManager mbnInterfaceMgr = (MbnInterfaceManager)Activator.CreateInstance(Marshal.GetTypeFromCLSID(new Guid("BDFEE05B-4418-11DD-90ED-001C257CCFF1")));
        private IMbnRadio mbnRadio;

        private IMbnInterfaceManager infMgr;


        private IMbnInterface[] arrInterface;

        public Mb3gCtrl() { }
        /// <summary>
        /// Returns 1 once the sink is advised on the radio-events connection point, or 0 if any
        /// step throws; the cookie is held only in this local.
        /// </summary>
        public int StartNotify()
        {
            uint pdwCookie = 0;
            try
            {
                MbnApi.MbnInterfaceManager pInterfaceMgr = new MbnInterfaceManager();
                IMbnInterfaceManager infMgrNotify = (MbnApi.IMbnInterfaceManager)pInterfaceMgr;
                Guid RadioEventsGuid = typeof(IMbnRadioEvents).GUID;
                IConnectionPoint pNotifyConn;
                pInterfaceMgr.FindConnectionPoint(ref RadioEventsGuid, out pNotifyConn);
                RadioEventsSink pSink = new RadioEventsSink(this);
                pNotifyConn.Advise(pSink, out pdwCookie);
            }
            catch
            {
                return 0;
            }
            return 1;
        }

        public int MbRadioState()
        {
            try
            {
                MbnApi.MbnInterfaceManager pInterfaceMgr = new MbnInterfaceManager();
                infMgr = (MbnApi.IMbnInterfaceManager)pInterfaceMgr;
                arrInterface = (IMbnInterface[])infMgr.GetInterfaces();//Enumerates the mobile broadband interfaces.
                // Only the first interface is used; an empty array throws here and the method
                // returns 2.
                mbnRadio = (IMbnRadio)arrInterface[0];
                if (mbnRadio.SoftwareRadioState == MBN_RADIO.MBN_RADIO_OFF)
                    return 0;
                else
                    return 1;
            }
            catch { return 2; }
        }
        public delegate void _LinkToEventHandler(int state);
        public event _LinkToEventHandler Evt;

        public void SendEventMessage()
        {
            int state = MbRadioState();
            if (Evt != null)
            {
                Evt(state);
            }
        }

        /// <summary>
        /// A state of 2 returns false without sending a request. Otherwise the request is sent and
        /// true is returned without waiting; the completion arrives through
        /// OnSetSoftwareRadioStateComplete.
        /// </summary>
        public bool MbRadiodOn()
        {
            if (MbRadioState() == 2)
                return false;
            uint requestId;
            mbnRadio.SetSoftwareRadioState(MBN_RADIO.MBN_RADIO_ON, out requestId);
            return true;
        }
        public bool MbRadiodOff()
        {
            if (MbRadioState() == 2)
                return false;
            uint requestId;
            mbnRadio.SetSoftwareRadioState(MBN_RADIO.MBN_RADIO_OFF, out requestId);
            return true;
        }
    }

    /// <summary>
    /// Both radio callbacks go to SendEventMessage, so listeners get the state read at callback
    /// time, not anything taken from the callback arguments.
    /// </summary>
    internal class RadioEventsSink
        : IMbnRadioEvents
    {
        Mb3gCtrl myMb;
        public RadioEventsSink(Mb3gCtrl mbNotify)
        {
            myMb = mbNotify;
        }
        //
        // Callback for radio state change notification.
        //
        public void OnRadioStateChange(MbnApi.IMbnRadio newInterface)
        {
            myMb.SendEventMessage();
        }

        public void OnSetSoftwareRadioStateComplete(IMbnRadio mbnRadio, uint reqID, int reqState)
        {
            myMb.SendEventMessage();
        }
    }
}
