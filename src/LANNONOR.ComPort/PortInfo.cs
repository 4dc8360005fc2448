/*
 * Lists the serial port names the system reports and finds which of them can be opened, by opening
 * each one and closing it again. Results come back sorted by the number after "COM".
 * GetPortInfoPool and TestPortPool first look in the shared Pool registry and report ports found
 * there as available without a test open.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.IO.Ports;


namespace LANNONOR.ComPort
{
    /// <summary>
    /// Result of probing one port: ErrorStatus holds the message from a failed open and stays empty
    /// when the open worked.
    /// </summary>
    public class PortStatusClass
    {
        public string ErrorStatus = "";
        public bool available = true;
        public string name;
    }

    [ClassInterface(ClassInterfaceType.AutoDual)]
    [Guid("DFBE03CE-F82F-4D5A-AF87-8C340BC69040")]
    public class PortInfo
    {
        /// <summary>
        /// The list copy exists only so the names can be sorted. Each name must be "COM" followed
        /// by digits that fit a short, otherwise Convert.ToInt16 throws and the sort fails.
        /// </summary>
        public string[] GetPortNames()
        {
            string[] Portsall = SerialPort.GetPortNames();
            List <string> Ports = new List<string>();
            foreach (string comport in Portsall)
            {
                Ports.Add(comport);
            }
            Ports.Sort(delegate (string s1, string s2)
            {  // sort by the number after "COM" in natural sort order (COM2 before COM15)
                int port1 = Convert.ToInt16(s1.Substring(3));
                int port2 = Convert.ToInt16(s2.Substring(3));
                return port1.CompareTo(port2);
            }
            );
            return Ports.ToArray();
        }

        public PortStatusClass[] GetPortInfo()
        {
            string[] ports = SerialPort.GetPortNames();
            List<PortStatusClass> portsstatus = new List<PortStatusClass>();
            foreach (string comport in ports)
            {
                PortStatusClass item = new PortStatusClass();
                item.name = comport;
                item.ErrorStatus = TestPort(comport);
                // Available exactly when TestPort returned an empty string.
                item.available = (item.ErrorStatus == string.Empty);
                portsstatus.Add(item);
            }

            portsstatus.Sort(delegate (PortStatusClass p1, PortStatusClass p2)
            {  // sort by the number after "COM" in natural sort order (COM2 before COM15)
                int port1 = Convert.ToInt16(p1.name.Substring(3));
                int port2 = Convert.ToInt16(p2.name.Substring(3));
                return port1.CompareTo(port2);
            }
            );
            return portsstatus.ToArray();
        }

        /// <summary>
        /// Opens and closes the port. It returns "" when the open works and the exception message
        /// otherwise, adding " (already open)" for UnauthorizedAccessException. Open failures never
        /// escape, because the last catch takes every exception.
        /// </summary>
        public string TestPort(string PortName)
        {
            IO_SerialPort sp = new IO_SerialPort();
            sp.PortName = PortName;
            string ret = "";
            try
            {
                sp.Open();
            }
            catch (InvalidOperationException ex)
            {
                ret = ex.Message;
            }
            catch (UnauthorizedAccessException ex)
            {
                ret = ex.Message + " (already open)";
            }
            catch (System.IO.IOException ex)
            {
                ret = ex.Message;
            }
            catch (Exception ex)
            {
                ret = ex.Message;
            }
            // Closes only when Open succeeded.
            if (sp.IsOpen == true)
            {
                sp.Close();
            }
            return ret;
        }
    public PortStatusClass[] GetPortInfoPool()
        {
            string[] ports = SerialPort.GetPortNames();
            List<PortStatusClass> portsstatus = new List<PortStatusClass>();
            // A new Pool is made only to reach the static Ports dictionary; Setup is never called
            // on it, so it registers nothing.
            Pool PortPool = new Pool();
            foreach (string comport in ports)
            {
                PortStatusClass item = new PortStatusClass();
                item.name = comport;
                // A port held by the pool is reported available without a test open.
                if (PortPool.Ports.ContainsKey(comport))
                {
                    item.available = true;
                }
                else
                {
                    IO_SerialPort sp = new IO_SerialPort();
                    sp.PortName = comport;
                    try
                    {
                        sp.Open();
                    }
                    catch (InvalidOperationException ex)
                    {
                        item.ErrorStatus = ex.Message;
                        item.available = false;
                    }
                    catch (UnauthorizedAccessException ex)
                    {
                        item.ErrorStatus = ex.Message + " (open in another application)";
                        item.available = false;
                    }
                    catch (System.IO.IOException ex)
                    {
                        item.ErrorStatus = ex.Message;
                        item.available = false;
                    }
                    catch (Exception ex)
                    {
                        item.ErrorStatus = ex.Message;
                        item.available = false;
                    }
                    if (sp.IsOpen == true)
                    {
                        sp.Close();
                    }
                }
                portsstatus.Add(item);
            }

            portsstatus.Sort(delegate (PortStatusClass p1, PortStatusClass p2)
            {  // sort by the number after "COM" in natural sort order (COM2 before COM15)
                int port1, port2;
                // Unlike the other two sorts, names not of the form "COM" plus a number fall back
                // to a case-insensitive text compare instead of throwing.
                if (!int.TryParse(p1.name.Substring(3), out port1) ||
                !int.TryParse(p2.name.Substring(3), out port2))
                    return p1.name.ToUpper().CompareTo(p2.name.ToUpper());

                return port1.CompareTo(port2);
            }
            );
            return portsstatus.ToArray();
        }

        /// <summary>
        /// A pooled port returns "" as if the open had worked.
        /// </summary>
        public string TestPortPool(string portName)
        {
            Pool PortPool = new Pool();
            if (PortPool.Ports.ContainsKey(portName))
                return "";
            else
                return TestPort(portName);
        }
    }
}
