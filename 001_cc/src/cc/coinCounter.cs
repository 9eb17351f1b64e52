/*
 * Drives a serial-connected counter through a text command protocol: each command is written with
 * a carriage return, and the reply arrives through the port's DataReceived event, which stores the
 * line in sRespond while SendCmdAndRead polls that field. A port is chosen either by scanning
 * every system port (GetPortNum, through CheckPort) or by name (ManualConnect). Both set up the
 * port the same way and accept it only when a "WIND?" reply contains "ns". Getter methods copy
 * replies into public fields, and setter methods format values into colon-prefixed commands. Most
 * exceptions are caught and ignored, so a failed exchange leaves a field at its old value or
 * empty.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.IO.Ports;
using System.Threading;
using System.Globalization;

namespace CC
{
    class coinCounter
    {
        /// <summary>
        /// Replaced by GetPortNum and ManualConnect; the instance made in the constructor has no
        /// port name and no DataReceived handler, so it cannot receive replies.
        /// </summary>
        public SerialPort serialPortCC = null;
        public Dictionary<string, string> Commands_Dic = null;
        public string sPortNum = "";
        /// <summary>
        /// Written by CC_DataReceived on the serial event thread and read by the polling loop in
        /// SendCmdAndRead, which clears it before each command.
        /// </summary>
        public string sRespond = "";
        public int nBaudRate;
        /// <summary>
        /// Milliseconds; stays at 100 until Get_CC_Dwell reads a usable value.
        /// </summary>
        public int DWELL_TIME = 100; //ms
        public string m_dwell_start;
        /// <summary>
        /// Nanoseconds; Set_CC_Window keeps it within 1 to 8.
        /// </summary>
        public int COINCIDENCE_WINDOW = 3;  //nanoseconds
        public string m_window_start;
        public double TRUE_COINCIDENCE_WINDOW;
        public string ChanA;
        public string ChanB;
        public string Coin;
        public string sFirmware;
        public string sCh1Delay;
        public string sSub;
        public string sTrig;
        public string sGate;

        public coinCounter()
        {
            serialPortCC = new SerialPort();
            nBaudRate = 19200;
            CreateCommandsDic();
        }

        /// <summary>
        /// Each entry is keyed by the description text after the tab, and its value is the command
        /// text before the tab, trailing space included. A repeated description would make Add
        /// throw.
        /// </summary>
        private void CreateCommandsDic()
        {
            string s;
            string[] arrCommand = new string[2];
            Commands_Dic = new Dictionary<string, string>();

            s = ":CLEA \tSends the clear signal to the counters";
            arrCommand = s.Split('\t');
            Commands_Dic.Add(arrCommand[1], arrCommand[0]);

            s = ":DWEL N \tSets the dwell time to N seconds (N = 0.1 to 0.9, 1 to 9). ";
            arrCommand = s.Split('\t');
            // The placeholder is filled in, so this entry's value is ":DWEL 1 ".
            Commands_Dic.Add(arrCommand[1], arrCommand[0].Replace("N","1"));

            s = "DWEL? \tReturns the dwell time in milliseconds ";
            arrCommand = s.Split('\t');
            Commands_Dic.Add(arrCommand[1], arrCommand[0]);

            s = "FIRM? \tReturns the firmware release identifier";
            arrCommand = s.Split('\t');
            Commands_Dic.Add(arrCommand[1], arrCommand[0]);

            s = "GATE? \tReturns whether or not the GATE channel is enabled: 0 = No, 1 = Yes";
            arrCommand = s.Split('\t');
            Commands_Dic.Add(arrCommand[1], arrCommand[0]);

            s = "SUBT? \tReturns value indicating if accidentals are being subtracted from coincidences: 0 = No, 1 = Yes ";
            arrCommand = s.Split('\t');
            Commands_Dic.Add(arrCommand[1], arrCommand[0]);

            s = "TRIG? \tReturns the value of the trigger setting: 0 = Continuous, 1 = Start/Stop";
            arrCommand = s.Split('\t');
            Commands_Dic.Add(arrCommand[1], arrCommand[0]);

            s = "WIND? \tReturns the coincidence window length in nanoseconds";
            arrCommand = s.Split('\t');
            Commands_Dic.Add(arrCommand[1], arrCommand[0]);

        }

        public void SendCommand(string sCommand)
        {
            try
            {
                // The command is trimmed and ended with a carriage return. Write errors, such as a
                // closed port or the 500 ms write timeout, are ignored.
                serialPortCC.Write(sCommand.Trim() + "\r");
            }
            catch
            {

            }

        }

        //send CC command and wait for return 
        public string SendCmdAndRead(string sCommand)
        {
            // Cleared first so that a reply left over from an earlier command is not returned as
            // this one's.
            sRespond = "";
            SendCommand(sCommand);
            // Up to 15 checks 100 ms apart, about 1.5 s in all. DoEvents keeps the form responsive
            // while waiting. If nothing arrives, "" is returned, and a reply of only whitespace is
            // returned as it stands.
            for (int i = 0; i < 15; i++)
            {
                if (sRespond.Trim() == "")
                {
                    Application.DoEvents();
                    Thread.Sleep(100);
                }
                else
                {
                    break;
                }
            }
            return sRespond;
        }

        //Auto connect CC by scanning all the serial port 
        public void GetPortNum()
        {
            // This local hides the field and is copied to it at the end, so the field becomes ""
            // when no port answers.
            string sPortNum = "";

            string[] ports = SerialPort.GetPortNames();

            for (int i = 0; i < ports.Length; i++)
            {
                // Each candidate is tried at the configured baud rate with 8 data bits, no parity
                // and one stop bit. A port that passes is left open in serialPortCC when the loop
                // breaks.
                serialPortCC = new SerialPort(ports[i], nBaudRate, Parity.None, 8, StopBits.One);
                if (CheckPort() == true)
                {
                    sPortNum = ports[i];
                    break;
                }
                else
                {
                    serialPortCC.Close();
                }
            }

            this.sPortNum = sPortNum;
        }

        //closes the serial port
        public void ClosePort()
        {
            try
            {
                serialPortCC.Close();
            }
            catch
            {
            }
        }

        //opens the serial port
        public void OpenPort()
        {
            try
            {
                if (serialPortCC.IsOpen == false)
                    serialPortCC.Open();
            }
            catch
            {
            }
        }

        //manuallu connects to cc
        public bool ManualConnect(string sPort)
        {
            bool bSuccess = true;

            // Unlike CheckPort, this closes the port when the probe reply is wrong. When an
            // exception is thrown, it returns false without closing.
            serialPortCC = new SerialPort(sPort, nBaudRate, Parity.None, 8, StopBits.One);

            serialPortCC.Handshake = Handshake.None;
            serialPortCC.RtsEnable = true;
            serialPortCC.DataReceived += new SerialDataReceivedEventHandler(CC_DataReceived);
            serialPortCC.ReadTimeout = 500;
            serialPortCC.WriteTimeout = 500;

            try
            {
                if (serialPortCC.IsOpen == false)
                    serialPortCC.Open();

                int nPos = -1;
                string response;
                response = SendCmdAndRead("WIND?");
                // For example, the reply "3 ns" gives position 2 and success, while an empty reply
                // or one without "ns" fails.
                if(response != "")
                    nPos = response.IndexOf("ns");
                
                if (nPos == -1)
                {
                    serialPortCC.Close();
                    bSuccess = false;
                    return bSuccess;
                }
            }

            catch(Exception)
            {
                bSuccess = false;
                return bSuccess;
            }
            return bSuccess;
        }

        //check the serial port of CC
        public bool CheckPort()
        {
            // Used by GetPortNum on a freshly built port. It leaves the port open whether or not
            // the probe succeeds, and the caller closes it on failure.
            bool bSuccess = true;

            serialPortCC.Handshake = Handshake.None;
            serialPortCC.RtsEnable = true;
            serialPortCC.DataReceived += new SerialDataReceivedEventHandler(CC_DataReceived);
            serialPortCC.ReadTimeout = 500;
            serialPortCC.WriteTimeout = 500;
            
            try
            {
                if (serialPortCC.IsOpen == false)
                    serialPortCC.Open();

                int nPos=-1;
                string response;
                response = SendCmdAndRead("WIND?");
                if (response != "")
                    nPos = response.IndexOf("ns");

                if (nPos == -1)
                {
                    bSuccess = false;
                    return bSuccess;
                }
            }
            catch
            {
                bSuccess = false;
                return bSuccess;
            }
            return bSuccess;
        }

        //wait for the incomming data
        private void CC_DataReceived(object sender, SerialDataReceivedEventArgs e)
        {
            // The pause lets the device finish sending. ReadLine then waits up to the 500 ms
            // ReadTimeout for a line end, and a timeout leaves sRespond unchanged.
            Thread.Sleep(100); //wait till finihsed sending
            try
            {
                sRespond = serialPortCC.ReadLine();
            }
            catch
            {
            }
        }

        //calculates the true window based on formulae gathered of physical result vs CC counter reading.
            //Used in main program for calcularing counts
        public void Calculate_True_Window(int CC_Window)
        {
            // Maps window settings 1 to 8 to fixed values; for example, setting 3 gives 2.9932.
            // Any other setting leaves TRUE_COINCIDENCE_WINDOW as it was, or 0 if it was never
            // set.
            if (CC_Window == 1)
                TRUE_COINCIDENCE_WINDOW = 1.0169;
            if (CC_Window == 2)
                TRUE_COINCIDENCE_WINDOW = 2.4998;
            if (CC_Window == 3)
                TRUE_COINCIDENCE_WINDOW = 2.9932;
            if (CC_Window == 4)
                TRUE_COINCIDENCE_WINDOW = 4.0452;
            if (CC_Window == 5)
                TRUE_COINCIDENCE_WINDOW = 4.5399;
            if (CC_Window == 6)
                TRUE_COINCIDENCE_WINDOW = 8.9033;
            if (CC_Window == 7)
                TRUE_COINCIDENCE_WINDOW = 9.8431;
            if (CC_Window == 8)
                TRUE_COINCIDENCE_WINDOW = 7.3711;
        }

        //GET the dwell time value (ms) of CC
        public void Get_CC_Dwell()
        {
            try
            {
                string response;
                response = SendCmdAndRead("DWEL?");
                // Every "s" and the surrounding whitespace are removed. A result of "0" is
                // ignored. Text that does not convert to an integer throws inside the try and
                // leaves DWELL_TIME unchanged.
                response = response.Replace("s","").Trim();

                if (response.Trim() == "0")
                {
                    return;
                }
                DWELL_TIME = Convert.ToInt32(response);
            }
            catch
            { 
            }
        }

        //GET the window value (ns) of CC
        public void Get_CC_Window()
        {
            try
            {
                string response;
                response = SendCmdAndRead("WIND?");
                // The last three characters are dropped, so "3 ns" becomes "3". A reply shorter
                // than three characters, or one that is not numeric, throws and leaves the field
                // unchanged.
                response = response.Substring(0, response.Length - 3);
                COINCIDENCE_WINDOW = Convert.ToInt32(response);
            }
            catch
            {
            }
        }

        //Get the counts of CC counter
        public void Get_CC_Counts()
        {
            try
            {
                // Three sequential exchanges of up to about 1.5 s each. The fields hold the raw
                // reply strings, and each is "" on timeout.
                ChanA = SendCmdAndRead("COUN:C1?");
                ChanB = SendCmdAndRead("COUN:C2?");
                Coin = SendCmdAndRead("COUN:CO?");
            }
            catch
            {
                MessageBox.Show("Error to get COUN C1 C1 CC ");
            }
        }

        //Gets the Firmware
        public void Get_CC_Firmware()
        {
            sFirmware = SendCmdAndRead("FIRM?");
        }

        // set the dwell time value (ms) of CC
        public void Set_CC_DWELL(string sTime)
        {
            // sTime is in milliseconds and must be an integer string, otherwise Convert throws out
            // of this method. For example, "500" becomes 0.5 and is formatted by "####.#" as ".5",
            // so ":DWEL .5" is sent, while "2000" becomes "2".
            int nTime = Convert.ToInt32(sTime);
            double dTime = Convert.ToDouble(nTime) / 1000; //Convert to seconds

            SendCommand(":DWEL " + dTime.ToString("####.#", CultureInfo.InvariantCulture));
        }

        // set the window value (ns) of CC
        public void Set_CC_Window(string sWindow)
        {
            sWindow = sWindow.Replace("ns", "").Trim();
            int nWindow = Convert.ToInt32(sWindow);
            // Clamped to 1 to 8, so "12 ns" sends 8 and "0" sends 1. The field is updated before
            // the command is sent and is not confirmed by the device.
            if (nWindow > 8)
                nWindow = 8;
            if (nWindow < 1)
                nWindow = 1;

            COINCIDENCE_WINDOW = nWindow;

            SendCommand(":WIND " + nWindow.ToString());
        }

        //Get state of GATE (enabled or disabled) from Cc
        public void Get_CC_Gate()
        {
            sGate = SendCmdAndRead("GATE?");
        }

        //Set State of GATE (enabled or disabled on cc
        public void Set_CC_Gate(string sS)
        {
            // Any text other than "enabled" (case-insensitive) disables the gate. sGate then holds
            // the caller's text, not a device reply.
            if (sS.ToUpper().Trim() == "ENABLED")
                SendCommand(":GATE 1");
            else
                SendCommand(":GATE 0");
            sGate = sS;
        }

        //Get state of TRIG (continuous or start/stop) from Cc
        public void Get_CC_Trig()
        {
            sTrig = SendCmdAndRead("TRIG?").Trim();
        }

        //Set State of CC TRIG (Continuous or start/stop)
        public void Set_CC_Trig(string sS)
        {
            // Anything other than "continuous" (case-insensitive) selects start/stop mode. sTrig
            // stores the caller's text.
            if (sS.ToLower().Trim() == "continuous")
                SendCommand(":TRIG 0");
            else
                SendCommand(":TRIG 1");
            sTrig = sS;
        }

        //Get State of CC SUB (yes or no)
        public void Get_CC_Sub()
        {
            sSub = SendCmdAndRead("SUBT?");
        }

        //Set State of CC SUB (Yes or no)
        public void Set_CC_Sub(string sS)
        {
            // Stored before sending. Anything other than "yes" (case-insensitive) sends 0.
            sSub = sS;
            if (sS.ToUpper().Trim() == "YES")
                SendCommand(":SUBT 1");
            else
                SendCommand(":SUBT 0");
        }

        //Get State of CC DELAY CH1
        public void Get_CC_Ch1Delay()
        {
            sCh1Delay = SendCmdAndRead("DELA?");
        }

        //Set State of CC delay ch1
        public void Set_CC_Ch1Delay(string sS)
        {
            sCh1Delay = sS;
            // The text is appended to the command exactly as given, with no range check.
            SendCommand(":DELA " + sS);
        }

        public delegate void SetTextDeleg(string text);
    }
}
