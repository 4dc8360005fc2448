/*
 * Sends queued text as Morse code by switching the DTR or RTS line of a serial port, with an
 * optional PTT line on a second port. Setup opens the pooled ports and binds delegates to
 * keyHardwareIO line methods. Add appends bytes to a fixed buffer, and Start launches a
 * high-priority thread running cwkbd. That thread consumes bytes from outPtr up to inPtr, turns
 * each into a dot/dash pattern, and times every element and gap with QueryPerformanceCounter
 * busy-waits sized by Elements. The calling threads and the sender share inPtr, outPtr, _running
 * and _paused without locks, which is why clearBuffer and Paused join the sender thread. Bracketed
 * commands change speed or insert waits, and an apostrophe joins the next two characters into one.
 */
using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using LANNONOR.LOGic.Morse;
using System.Diagnostics;
using System.Threading;
using System.Security;
using LANNONOR.ComPort;

namespace LANNONOR.LOGic
{
    /// <summary>
    /// Exposed to COM as a dual interface; its four events are raised to COM clients through
    /// IwwCWKeyboardEvents.
    /// </summary>
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [Guid("74AE2F9F-64A1-457D-B32F-9DF25F562959")]
    [ComSourceInterfaces(typeof(IwwCWKeyboardEvents))]
    public class CWKeyboard : IDisposable
    {
        /// <summary>
        /// The counter values read here are the "clicks" that every element length and wait in this
        /// class is measured in.
        /// </summary>
        [SuppressUnmanagedCodeSecurity]
        [DllImport("Kernel32.dll", EntryPoint = "QueryPerformanceCounter")]
        private static extern bool QueryPerformanceCounter(out long lpPerformanceCount);

        [SuppressUnmanagedCodeSecurity]
        [DllImport("Kernel32.dll", EntryPoint = "QueryPerformanceFrequency")]
        private static extern bool QueryPerformanceFrequency(out long lpPerformanceFreq);

        public delegate void delCharacterSending();
        /// <summary>
        /// Raised once for each buffer byte the sender consumes, including spaces, control bytes,
        /// command text and both halves of an apostrophe pair, so a listener can follow the send
        /// position.
        /// </summary>
        public event delCharacterSending OnCharacterSending;

        public delegate void delOnStart();
        public event delOnStart OnStart;

        public delegate void delOnFinish();
        public event delOnFinish OnFinish;

        public delegate void delOnSpeedChange(double WPM);
        public event delOnSpeedChange OnSpeedChange;

        /// <summary>
        /// Returns a fresh object holding the SerialLines integer values for clients that cannot
        /// use the enum directly.
        /// </summary>
        public SerialLineEnum Line { get { return new SerialLineEnum(); } }
        /// <summary>
        /// Sent bytes stay in place; the indexes only rewind when Add finds the sender idle with
        /// everything sent, or when clearBuffer runs.
        /// </summary>
        private byte[] kbdBuffer = new Byte[10000];
        /// <summary>
        /// Limits how far past inPtr searchAhead looks for ']', and decides whether getCommand
        /// waits for one to arrive.
        /// </summary>
        private const int MAX_COMMAND_LEN = 6;
        private Thread t;

        /// <summary>
        /// inPtr is the index of the last queued byte (-1 when nothing is queued) and outPtr the
        /// next byte to send; the buffer is drained once outPtr &gt; inPtr.
        /// </summary>
        private int inPtr = -1;
        private int outPtr = 0;

        public Elements Elements = new Elements();

        private MorseCharacterArray morseCharArray = new MorseCharacterArray();

        /// <summary>
        /// The speed that "[S]" restores. It is set by the WPM setter and, just before each numeric
        /// speed command, to the speed in force at that moment.
        /// </summary>
        private double lastWPM = 0;

        private IPort keyComPort = null;
        private IPort pttComPort = null;
        private Pool keyPooledPort;
        private Pool pttPooledPort;
        private string _setupErrorMessage;

        /// <summary>
        /// keyIO is created once and rebound by every Setup, while pttIO is recreated for each PTT
        /// setup and nulled when PTT is released.
        /// </summary>
        keyHardwareIO keyIO = new keyHardwareIO();
        keyHardwareIO pttIO;

        /// <summary>
        /// keydelegate holds a line on for a span of clicks; the other two delegates only set the
        /// line level, for tuning and PTT.
        /// </summary>
        delegate void keydelegate(long clicks);
        delegate void setPTTDelegate(bool key);
        delegate void setTuneDelegate(bool key);

        keydelegate keyElement;
        setPTTDelegate ptt;

        private bool _running;
        private bool _paused;
        private bool _waiting;

        setTuneDelegate key;

        public string SetupErrorMessage
        {
            get { return _setupErrorMessage; }
        }

        public string keyPort
        {
            get { return (keyPooledPort != null ? keyPooledPort.PortName : ""); }
        }

        public SerialLines keyLine
        {
            get
            {
                // Delegate equality compares target and method, so this matches only when key was
                // bound to this same keyIO's bool overload of key_dtr.
                if (key == new setTuneDelegate(keyIO.key_dtr))
                    return SerialLines.DTR;
                else if (key == new setTuneDelegate(keyIO.key_rts))
                    return SerialLines.RTS;
                return SerialLines.none;
            }
        }

        public string pttPort
        {
            get { return (pttPooledPort != null ? pttPooledPort.PortName : ""); }
        }

        public SerialLines pttLine
        {
            get
            {
                // pttIO is null until a PTT port is set up, so without one the result is none.
                if (pttIO != null)
                {
                    if (ptt == new setPTTDelegate(pttIO.key_dtr))
                        return SerialLines.DTR;
                    else if (ptt == new setPTTDelegate(pttIO.key_rts))
                        return SerialLines.RTS;
                }
                return SerialLines.none;
            }
        }

        public double WPM
        {
            get { return Elements.WPM; }
            set
            {
                // MakeElements recomputes the element lengths from the new speed, and lastWPM is
                // set so a later "[S]" returns to this value.
                Elements.WPM = value;
                Elements.MakeElements();
                lastWPM = value;
            }
        }

        public bool Running { get { return _running; } }
        public bool Paused
        {
            get { return _paused; }
            set
            {
                // Pausing only sets the flag; the sender checks it after each byte and returns,
                // leaving _running true and PTT keyed.
                if (_running && _paused != value)
                {
                    // A paused sender returns after its current character; it is waited for, so
                    // only one sender resumes.
                    if (!value) t.Join();
                    _paused = value;

                    if (!_paused)
                    {
                        // The sender lowered the process priority when it paused, so resuming
                        // raises it again.
                        using (Process CurrentProcess = Process.GetCurrentProcess())
                        {
                            CurrentProcess.PriorityClass = ProcessPriorityClass.AboveNormal;
                        }
                        // The new sender continues at outPtr, so text added while paused is sent
                        // too.
                        t = new Thread(new ThreadStart(cwkbd));
                        t.Priority = ThreadPriority.Highest;
                        t.Start();
                    }
                }
            }
        }

        public bool Waiting { get { return _waiting; } }
        private bool _tune;
        private Thread watchDog;
        public bool Tune
        {
            get { return _tune; }
            set
            {
                // clearBuffer stops any sender first. The key line, and PTT if configured, are
                // then held at the requested level.
                _tune = value;
                clearBuffer();
                key(value);
                if (pttPooledPort != null) ptt(value);

                if (value == true)
                {
                    // Turning tune on starts a thread that turns it off again after 20 seconds
                    // unless tune is turned off sooner.
                    watchDog = new Thread(new ThreadStart(tune_watchdog));
                    watchDog.Priority = ThreadPriority.Highest;
                    watchDog.Start();
                }
                else if (watchDog != null)
                    watchDog.Abort();
            }
        }

        /// <summary>
        /// Goes through the Tune setter, so the key and PTT lines drop and the buffer is cleared
        /// again.
        /// </summary>
        void tune_watchdog()
        {
            Thread.Sleep(20000);
            Tune = false;
        }

        public CWKeyboard()
        {
            long ClicksPerSecond;
            // Passes counter ticks per second to Elements, so every element length it computes
            // comes out in clicks.
            QueryPerformanceFrequency(out ClicksPerSecond);
            Elements.BaseHz = ClicksPerSecond;
        }

        /// <summary>
        /// Appends raw bytes at inPtr and starts sending if idle; an idle buffer whose text is all
        /// sent starts over at its beginning. Characters are cast to a byte, so anything above 0xFF
        /// loses its high bits.
        /// </summary>
        public void Add(string s)
        {
            char[] chars = s.ToCharArray();
            if (!_running && outPtr > inPtr)
            {
                inPtr = -1;
                outPtr = 0;
            }
            for (int i = 0; i < s.Length; i++)
                kbdBuffer[++inPtr] = (Byte)chars[i];

            // Start does nothing without a key port, so the text stays queued and _running stays
            // false.
            if (!_running) this.Start();
        }
        /// <summary>
        /// Removes the last queued byte only while it is still unsent and is not the byte at
        /// outPtr. For example, with outPtr 3 and inPtr 5 the byte at 5 goes; with both at 5 it
        /// stays and false is returned.
        /// </summary>
        public Boolean Backspace()
        {
            if (outPtr >= inPtr || inPtr == -1) return false;
            inPtr--;
            return true;
        }
        /// <summary>
        /// Drops and releases any existing key and PTT ports, then opens the requested ones. An
        /// empty name or SerialLines.none leaves that function off. On failure it returns false
        /// with SetupErrorMessage set; a key port failure returns before any PTT port is opened.
        /// </summary>
        public Boolean Setup(string keyPortName, SerialLines keyLine, string pttPortName, SerialLines pttLine)
        {
            clearBuffer();

            keyPortName = keyPortName.Trim();
            pttPortName = pttPortName.Trim();

            if (keyPooledPort != null)
            {
                if (key != null) key(false);
                keyPooledPort.Dispose();
                keyPooledPort = null;
            }

            if (pttPooledPort != null)
            {
                if (ptt != null) ptt(false);
                pttPooledPort.Dispose();
                pttPooledPort = null;
                pttIO = null;
            }

            if (!String.IsNullOrEmpty(keyPortName) && keyLine != SerialLines.none)
            {
                keyPooledPort = new Pool();
                // A failed setup leaves the key port unset, so Start will not send until a later
                // Setup succeeds.
                if (!keyPooledPort.Setup(keyPortName, 0, 0, "Keyer (" + keyLine.ToString() + ")",
                    keyLine == SerialLines.DTR, keyLine == SerialLines.RTS, true, false))
                {
                    _setupErrorMessage = keyPooledPort.ErrorMsg;
                    keyPooledPort = null;
                    return false;
                }
                keyComPort = keyPooledPort.Library.Port;
                keyIO.ComPort = keyComPort;
                if (keyLine == SerialLines.DTR)
                {
                    // The long overload goes to keyElement for timed dots and dashes; the bool
                    // overload goes to key for tuning and release.
                    keyElement = new keydelegate(keyIO.key_dtr);
                    key = new setTuneDelegate(keyIO.key_dtr);
                }
                else if (keyLine == SerialLines.RTS)
                {
                    keyElement = new keydelegate(keyIO.key_rts);
                    key = new setTuneDelegate(keyIO.key_rts);
                }
                else
                    throw new Exception("Invalid value passed to keyLine");
            }

            if (!String.IsNullOrEmpty(pttPortName) && pttLine != SerialLines.none)
            {
                pttPooledPort = new Pool();
                if (!pttPooledPort.Setup(pttPortName, 0, 0, "Keyer PTT (" + pttLine.ToString() + ")",
                    pttLine == SerialLines.DTR, pttLine == SerialLines.RTS, false, false))
                {
                    _setupErrorMessage = pttPooledPort.ErrorMsg;
                    pttPooledPort = null;
                    return false;
                }
                pttComPort = pttPooledPort.Library.Port;
                pttIO = new keyHardwareIO();
                pttIO.ComPort = pttComPort;
                if (pttLine == SerialLines.DTR)
                    ptt = new setPTTDelegate(pttIO.key_dtr);
                else if (pttLine == SerialLines.RTS)
                    ptt = new setPTTDelegate(pttIO.key_rts);
                else
                    throw new Exception("Invalid value passed to pttLine");
            }

            Elements.MakeElements();


            return true;
        }
        private void Start()
        {
            if (keyPooledPort != null)
            {
                if (pttPooledPort != null)
                {
                    // PTT is keyed 10 ms before the sender starts, giving the radio time to switch
                    // before the first element.
                    ptt(true);
                    Thread.Sleep(10);
                }

                using (Process CurrentProcess = Process.GetCurrentProcess())
                {
                    CurrentProcess.PriorityClass = ProcessPriorityClass.AboveNormal;
                }
                // Set before the sender runs, so an Add meanwhile starts no second sender.
                _running = true;
                t = new Thread(new ThreadStart(cwkbd));
                t.Priority = ThreadPriority.Highest;
                t.Start();
                // Raised on the calling thread once the sender thread has been started.
                if (OnStart != null) OnStart();
            }
        }
        /// <summary>
        /// Resets both pointers so the sender's loop condition fails. It then waits for that
        /// thread, unless it is called from the sender itself. A paused run ends here: PTT drops
        /// and the next Add starts a sender.
        /// </summary>
        public void clearBuffer()
        {
            inPtr = -1;
            outPtr = 0;
            if (t != null && t != Thread.CurrentThread) t.Join();
            // A sender that is not paused drops PTT and clears the flags itself when it ends; a
            // paused one has already returned, so that is done here.
            if (_paused)
            {
                if (pttPooledPort != null) ptt(false);
                _running = false;
                _paused = false;
            }
        }
        /// <summary>
        /// Raises OnCharacterSending, yields once, then spins until the given number of clicks has
        /// passed. It also stops if the counter reads below its start value. For example, 120000
        /// clicks at 10,000,000 per second is a 12 ms gap.
        /// </summary>
        private void delay_callback(long clicks)
        {
            long currentClicks;
            QueryPerformanceCounter(out currentClicks);
            long startClicks = currentClicks;
            long endClicks = currentClicks + clicks;
            if (OnCharacterSending != null) OnCharacterSending();
            Thread.Sleep(0);
            do { QueryPerformanceCounter(out currentClicks); }
            while (currentClicks < endClicks && currentClicks >= startClicks);
        }
        /// <summary>
        /// The same busy-wait without the event; it is used for gaps inside a character, which
        /// consume no buffer byte.
        /// </summary>
        private void delay(long clicks)
        {
            long currentClicks;
            QueryPerformanceCounter(out currentClicks);
            long iclicks = currentClicks;
            long eclicks = iclicks + clicks;
            Thread.Sleep(0);
            do { QueryPerformanceCounter(out currentClicks); }
            while (currentClicks < eclicks && currentClicks >= iclicks);
        }
        /// <summary>
        /// Stops any sender, drops the key and PTT lines, and releases both pooled ports.
        /// </summary>
        public void Dispose()
        {
            clearBuffer();

            if (keyComPort != null)
            {
                if (key != null) key(false);

                if (keyPooledPort != null)
                {
                    keyPooledPort.Dispose();
                    keyPooledPort = null;
                }
            }

            if (pttComPort != null)
            {
                if (ptt != null) ptt(false);

                if (pttPooledPort != null)
                {
                    pttPooledPort.Dispose();
                    pttPooledPort = null;
                }
            }

            keyIO = null;
            pttIO = null;
        }
        private void cwkbd()
        {
            // Returns when the buffer is empty or fully consumed, without OnFinish. What Start or a
            // resume raised (PTT, priority, _running) is dropped again.
            if (outPtr > inPtr || inPtr == -1) //there is nothing in the buffer
            {
                using (Process CurrentProcess = Process.GetCurrentProcess())
                {
                    CurrentProcess.PriorityClass = ProcessPriorityClass.Normal;
                }
                if (pttPooledPort != null) ptt(false);
                _running = false;
                return;
            }

            _running = true;
            // Leading spaces and carriage returns are consumed with an event but no timing, so a
            // run never opens with a word or character gap.
            while (kbdBuffer[outPtr] == 0x20 || kbdBuffer[outPtr] == 0x0D)
            {
                if (OnCharacterSending != null) OnCharacterSending();
                outPtr++;
            }

            while (outPtr <= inPtr)
            {
                string element;
                byte x = kbdBuffer[outPtr];

                // An apostrophe sends the next two bytes as one character. Their patterns are
                // joined by ",", which the element loop turns into a single inter-element gap. For
                // example, "'AR" keys A and R with no character gap between them.
                if (x == 0x27) //ASCII value for apostrophe
                {
                    bool pairMissing = false;
                    // Fewer than two bytes follow the apostrophe, so it polls for up to 2 seconds
                    // for the typist to add them.
                    if (outPtr + 2 > inPtr)
                    {
                        pairMissing = true;
                        long ClicksPerSecond, startClicks, endClicks;
                        QueryPerformanceFrequency(out ClicksPerSecond);
                        QueryPerformanceCounter(out startClicks);
                        long finalClicks = startClicks + ClicksPerSecond * 2;

                        do
                        {
                            if (outPtr + 2 <= inPtr)
                            {
                                pairMissing = false;
                                break;
                            }
                            Thread.Sleep(0);
                            QueryPerformanceCounter(out endClicks);
                        } while (endClicks < finalClicks && endClicks > startClicks);
                    }

                    // If the pair never arrives, only the apostrophe byte is consumed and " "
                    // produces a single inter-element gap.
                    if (pairMissing)
                        element = " ";
                    else
                    {
                        // Leaves outPtr on the second byte of the pair; the increment at the end
                        // of the loop moves past it.
                        element = morseCharArray[kbdBuffer[++outPtr]] + "," + morseCharArray[kbdBuffer[++outPtr]];
                        if (OnCharacterSending != null)
                        {
                            OnCharacterSending();
                            OnCharacterSending();
                        }
                    }
                }
                else if (kbdBuffer[outPtr] == 0x5B)
                {
                    element = "";
                    string command = getCommand();
                    // An empty result means no ']' arrived in time or the command was "[]". In
                    // either case the whole queue is dropped, and x = 0 makes this byte produce no
                    // timing. clearBuffer skips the join here because it runs on the sender
                    // itself.
                    if (command == "")
                    {//error
                        clearBuffer();
                        x = 0;
                    }
                    else if(command.Substring(0,1) == "S" || char.IsDigit(command,0))
                    {
                        if (command == "S")
                        {
                            Elements.WPM = lastWPM;
                            if (OnSpeedChange != null)
                                OnSpeedChange(lastWPM);
                        }
                        else
                        {
                            bool bPercent = command.Substring(command.Length - 1) == "%";
                            if(bPercent) command = command.Substring(0, command.Length - 1);
                            command = makeNumber(command);
                            
                            if (command.Length > 0)
                            {
                                // After makeNumber only digits and dots remain, so a leading
                                // character that is not a digit can only be '.', and it is
                                // dropped: ".5" parses as 5.
                                double newWPM = Convert.ToDouble(char.IsDigit(command, 0) ? command : command.Substring(1), System.Globalization.CultureInfo.InvariantCulture);

                                // Math.Round rounds half to even, so 25 WPM at 50% becomes 12, not
                                // 13. Results are clamped to the range 5 to 99 WPM.
                                if (bPercent) newWPM = Math.Round((Elements.WPM * (newWPM / 100)), 0);
                                if(newWPM < 5) newWPM = 5;
                                else if (newWPM > 99) newWPM = 99;


                                // The speed in force before this change becomes the one "[S]"
                                // returns to.
                                lastWPM = Elements.WPM;
                                Elements.WPM = newWPM;
                                if (OnSpeedChange != null)
                                    OnSpeedChange(newWPM);
                            }
                        }

                        // Runs after every speed command, including one like "[SX]" whose number
                        // is empty and which leaves the speed unchanged.
                        Elements.MakeElements();
                    }
                    else if (command.Substring(0, 1) == "W")
                    {
                        _waiting = true;
                        command = makeNumber(command);
                        double delay = 5;
                        if (command.Length > 0)
                        {
                            delay = Convert.ToDouble(makeNumber(command), System.Globalization.CultureInfo.InvariantCulture);
                        }
                        long ClicksPerSecond, startClicks, endClicks;
                        QueryPerformanceFrequency(out ClicksPerSecond);
                        QueryPerformanceCounter(out startClicks);

                        long endWaitClicks = startClicks + (long)(ClicksPerSecond * delay);
                        do
                        {
                            Thread.Sleep(0);
                            QueryPerformanceCounter(out endClicks);
                        } while (endClicks < endWaitClicks && endClicks > startClicks);
                        _waiting = false;

                    }
                }
                else
                    element = morseCharArray[x];

                // Control bytes other than CR produce only an event. CR, like every other byte
                // except space and '|', takes the default path.
                if (x >= 0x20 || x == 0x0D)
                {
                    switch (x)
                    {
                        // A space keys nothing; it is only a word gap.
                        case 0x20:
                            delay_callback(Elements.InterWordLength);
                            break;

                        // '|' keys nothing and inserts half a dot length.
                        case 0x7C:
                            delay_callback(Elements.HalfDitLength);
                            break;


                        default:
                            // Every character starts with a character gap. Then each '.' or '-' in
                            // its pattern is keyed, and any other symbol in the pattern becomes an
                            // inter-element gap.
                            delay_callback(Elements.InterCharLength);
                            for (int i = 0; i < element.Length; i++)
                            {
                                switch (element.Substring(i, 1))
                                {
                                    case ".":
                                        // Returns only after the line has been held for the whole
                                        // element and released again.
                                        keyElement(Elements.DitLength);
                                        break;
                                    case "-":
                                        keyElement(Elements.DahLength);
                                        break;
                                    default:
                                        delay(Elements.InterElemLength);
                                        break;
                                }
                            }
                            break;
                    }
                }
                else if (OnCharacterSending != null)
                    OnCharacterSending();
                outPtr++;
                // The pause check runs only after a whole byte has been sent. The sender returns
                // without dropping PTT or clearing _running, and the Paused setter later starts a
                // new sender.
                if (_paused)
                {
                    using (Process CurrentProcess = Process.GetCurrentProcess())
                    {
                        CurrentProcess.PriorityClass = ProcessPriorityClass.Normal;
                    }

                    return;
                }
            }


            // The normal end of a run: priority back to Normal, PTT dropped, flags cleared, and
            // OnFinish raised on the sender thread.
            using (Process CurrentProcess = Process.GetCurrentProcess())
            {
                CurrentProcess.PriorityClass = ProcessPriorityClass.Normal;
            }
            if (pttPooledPort != null) ptt(false);
            _running = false;
            _paused = false;

            if (OnFinish != null) OnFinish();
        }
        /// <summary>
        /// Returns the index of the first matching byte after outPtr, or -1. The second bound is
        /// always the larger one, so the scan runs to MAX_COMMAND_LEN bytes past inPtr.
        /// </summary>
        private int searchAhead(byte searchVal)
        {
            for (int i = outPtr + 1; i <= inPtr || i <= inPtr + MAX_COMMAND_LEN; i++)
                if (kbdBuffer[i] == searchVal)
                    return i;
            return -1;
        }
        /// <summary>
        /// Raises the event for '[' and finds the ']'. If none is found and fewer than
        /// MAX_COMMAND_LEN bytes are queued after outPtr, it polls for up to 4 seconds; otherwise
        /// it gives up with "". The text between the brackets is returned trimmed and upper-cased,
        /// so "[ w3 ]" gives "W3".
        /// </summary>
        private string getCommand()
        {
            if (OnCharacterSending != null) OnCharacterSending();

            string retVal = "";

            bool commandBad = false;
            int eol = searchAhead(0x5D);
            if (eol == -1)
            { //didn't find an ender at this point
                commandBad = true;
                if ((inPtr - outPtr) < MAX_COMMAND_LEN)//wait for an ender
                {
                    long ClicksPerSecond, startClicks, endClicks;
                    QueryPerformanceFrequency(out ClicksPerSecond);
                    QueryPerformanceCounter(out startClicks);
                    long finalClicks = startClicks + ClicksPerSecond * 4;

                    do
                    {
                        eol = searchAhead(0x5D);
                        if (eol != -1)
                        {
                            commandBad = false;
                            break;
                        }
                        Thread.Sleep(0);
                        QueryPerformanceCounter(out endClicks);
                    } while (endClicks < finalClicks && endClicks > startClicks);
                }
            }
            if (commandBad) return "";

            // For "[S20]" starting at 0, eol is 4. The loop copies bytes 1 to 3 with one event
            // each and leaves outPtr at 4, on the ']'.
            for (int i = outPtr++; i < eol - 1; i++)
            {
                retVal += System.Convert.ToChar(kbdBuffer[outPtr]);
                outPtr++;
                if (OnCharacterSending != null) OnCharacterSending();
            }
            return retVal.Trim().ToUpper();
        }
        /// <summary>
        /// Turns commas into dots and strips everything but digits and dots. If more than one dot
        /// remains, all dots are removed. So "1,5" becomes "1.5", "1.2.3" becomes "123", and "S25"
        /// becomes "25".
        /// </summary>
        private string makeNumber(string s)
        {
            s = s.Replace(",", ".");
            s = System.Text.RegularExpressions.Regex.Replace(s, @"[^0-9.]", "");
            if (System.Text.RegularExpressions.Regex.Matches(s, Regex.Escape(".")).Count > 1)
                s = s.Replace(".", "");
            return s;
        }
 
    }
    /// <summary>
    /// The COM event interface; its method names match CWKeyboard's event names, which is how
    /// ComSourceInterfaces links them.
    /// </summary>
    [Guid("F8C71133-6D45-4CDD-BA00-FF2DD5CC3065")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IwwCWKeyboardEvents
    {
        void OnCharacterSending();
        void OnStart();
        void OnFinish();
        void OnSpeedChange(double WPM);
    }
    /// <summary>
    /// Holds the integer values of SerialLines as public fields; CWKeyboard.Line hands one out.
    /// </summary>
    public class SerialLineEnum
    {
        public int NONE = (int)LANNONOR.ComPort.SerialLines.none;
        public int DTR = (int)LANNONOR.ComPort.SerialLines.DTR;
        public int RTS = (int)LANNONOR.ComPort.SerialLines.RTS; 
    }

    /// <summary>
    /// Drives one port's DTR or RTS line. The long overloads hold the line on for a span of clicks,
    /// and the bool overloads just set its level.
    /// </summary>
    public class keyHardwareIO
    {
        private IPort _comPort;
        public IPort ComPort
        {
            get { return _comPort; }
            set { _comPort = value; }
        }

        [SuppressUnmanagedCodeSecurity]
        [DllImport("Kernel32.dll")]
        private static extern bool QueryPerformanceCounter(out long lpPerformanceCount);

        [SuppressUnmanagedCodeSecurity]
        [DllImport("Kernel32.dll")]
        private static extern bool QueryPerformanceFrequency(out long lpPerformanceFreq);

        /// <summary>
        /// Reads the counter before raising DTR, so the time spent setting the line counts toward
        /// the element. It spins until the clicks have passed, or the counter reads below its
        /// start, then drops DTR.
        /// </summary>
        public void key_dtr(long clicks)
        {
            long currentClicks;
            QueryPerformanceCounter(out currentClicks);
            long startClicks = currentClicks;
            _comPort.DtrEnable = true;
            long endClicks = currentClicks + clicks;
            Thread.Sleep(0);
            do { QueryPerformanceCounter(out currentClicks); } while (currentClicks < endClicks && currentClicks >= startClicks);
            _comPort.DtrEnable = false;
        }
        /// <summary>
        /// Sets DTR and leaves it at that level, as needed for tuning and PTT.
        /// </summary>
        public void key_dtr(bool key) 
        {
            _comPort.DtrEnable = key;
        }

        /// <summary>
        /// The RTS counterpart of the timed key_dtr, with the same timing rules.
        /// </summary>
        public void key_rts(long clicks)
        {
            long currentClicks;
            QueryPerformanceCounter(out currentClicks);
            long startClicks = currentClicks;
            _comPort.RtsEnable = true;
            long endClicks = currentClicks + clicks;
            Thread.Sleep(0);
            do { QueryPerformanceCounter(out currentClicks); } while (currentClicks < endClicks && currentClicks >= startClicks);
            _comPort.RtsEnable = false;
        }
        /// <summary>
        /// The RTS counterpart of the level-setting key_dtr.
        /// </summary>
        public void key_rts(bool key)
        {
            _comPort.RtsEnable = key;
        }
    }
}
