/*
 * Hosts MainForm on its own STA thread with its own message loop so a COM client can drive the
 * band map. RunForm builds the form and the thread once, waits for the window handle, then copies
 * the map callback; later calls only show the form again. The other methods do nothing unless the
 * form exists and is not disposed, then marshal their work to the form thread: Invoke, which
 * waits, for showing, hiding and disposing, and BeginInvoke, which returns at once, for spots,
 * suspend, resume and tuning.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Threading;

namespace LANNONOR.LOGic.BandMap
{
    /// <summary>
    /// AutoDual exposes a class interface that COM clients can bind to either early or late.
    /// </summary>
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [Guid("C19A2413-4709-4120-B8FC-268BB224E541")]

    public class COMServer : IDisposable
    {
        public LANNONOR.LOGic.WorldMap.MapCallback Callback;
     
        private MainForm _formRef;
        public MainForm FormRef { get { return _formRef; } }
        private Thread t;

        public COMServer() { }

        private delegate void delNoParms();

        public bool formExists
        {
            get { return _formRef != null && !_formRef.IsDisposed; }
        }

        /// <summary>
        /// Show only decides whether the window is restored and raised; an existing form is made
        /// visible either way.
        /// </summary>
        public void RunForm(bool Show)
        {
           
            if (_formRef == null || _formRef.IsDisposed)
            {
                _formRef = new MainForm();
               
                // Show creates the window handle on this thread, so the form belongs to it and all
                // later access must be marshalled here.
                t = new Thread(() =>
                {
                    _formRef.Show();
                    Application.Run();
                });
                            
                t.SetApartmentState(ApartmentState.STA);
                // The message loop never ends by itself, so it must not keep the host process alive.
                t.IsBackground = true;
                t.Start();
               
                // InvokeRequired turns true only once the handle exists on the other thread;
                // before that, Invoke and BeginInvoke on the form cannot be used.
                do
                {
                    Thread.Sleep(10);
                } while (!_formRef.InvokeRequired);
                Callback = _formRef.bandMap1.Callback;
            }
            else
                _formRef.Invoke(new MethodInvoker(delegate { _formRef.Visible = true; }));

            if (Show && _formRef != null && !_formRef.IsDisposed)
            {
                _formRef.Invoke(new MethodInvoker(delegate {

                if (_formRef.WindowState == FormWindowState.Minimized)
                    _formRef.WindowState = FormWindowState.Normal;

                // Turning TopMost on and then back to its saved value raises the window without
                // changing the always-on-top setting.
                bool savedState = _formRef.TopMost;
                _formRef.TopMost = true;
                _formRef.TopMost = savedState;
                }));
            }
        }

        /// <summary>
        /// Hides rather than closes, so a later RunForm can show the same form again.
        /// </summary>
        public void CloseForm()
        {
            if (_formRef != null && !_formRef.IsDisposed)
            {
              _formRef.Invoke(new MethodInvoker(delegate { _formRef.Visible = false; }));
            }
        }
        
        public void AddSpot(LANNONOR.LOGic.WorldMap.spotRec sr)
        {
            if (_formRef != null && !_formRef.IsDisposed)
            {
                _formRef.BeginInvoke(new MethodInvoker(delegate {
                    _formRef.bandMap1.addSpot(new Spot(sr));
                }));
            }
        }

        public void Suspend() 
        {
            if (_formRef != null && !_formRef.IsDisposed)
            {
                _formRef.BeginInvoke(new MethodInvoker(delegate {
                    _formRef.bandMap1.suspend();
                }));
            }
        }

        public void Resume()
        {
            if (_formRef != null && !_formRef.IsDisposed)
            {
                _formRef.BeginInvoke(new MethodInvoker(delegate
                {
                    _formRef.bandMap1.resume();
                }));
            }
        }

        public void Tune(double F)
        {
            if (_formRef != null && !_formRef.IsDisposed)
            {
                _formRef.BeginInvoke(new MethodInvoker(delegate
                {
                    _formRef.bandMap1.tune(F);
                }));
            }
        }

        public void Dispose()
        {
          if (_formRef != null && !_formRef.IsDisposed)
          {
            // Close and Dispose run on the form's thread because controls must be destroyed by the
            // thread that owns them; ExitThread there ends that thread's message loop.
            _formRef.Invoke(new MethodInvoker(delegate {
              _formRef.Close();
              _formRef.Dispose();
              Application.ExitThread();
            }));
          }
        }
  }
}
