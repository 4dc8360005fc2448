using System;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;

namespace LANNONOR.LOGic.WorldMap
{
    //Main class to run the COM server for communication with the application
    //Set ClassInterface to Auto so a dual interface is used.
    [ClassInterface(ClassInterfaceType.AutoDual),
    GuidAttribute("5EC3438B-48A4-4667-B396-E13D33E97C54")]

    public class COMServer : IDisposable  
    {
        MainForm _formRef; //Reference to my form

        /// <summary>
        /// Reference to the Form that will be created.  Should not need to be used except for debugging.
        /// </summary>
        public MainForm FormRef
        {
            get { return _formRef; }
        }

        Thread t; //Thread to run the form
        string currentBand;
        
        public COMServer()
        {
        }

        /// <summary>
        /// Indicates if the form exists or not.  True if form exists and is not disposed, false otherwise.
        /// </summary>
        public bool formExists
        {
            get
            {
                return (_formRef != null && !_formRef.IsDisposed);
            }
        }



        public string CurrentBand
        {
            set
            {
                currentBand = value;

                if (_formRef != null && !_formRef.IsDisposed)
                    _formRef.BeginInvoke(new delNoParms(delegate() { _formRef.CurrentBand = value; }));

            }
            get
            {
                return currentBand;
            }
        }


        /// <summary>
        /// Runs the form.  Creates a new thread and runs the Application in that thread so that this program doesn't hang.
        /// </summary>
        /// <param name="Show">indicates if the form should be shown or not. Used for auto-boot</param>
        public void RunForm(bool Show)
        {
            if (_formRef == null || _formRef.IsDisposed)
            {

                _formRef = new MainForm();
                _formRef.ServerMode = true;        // Indicate that this is being called from a server

                // The form is created on the calling thread but shown and pumped here, so every
                // later access must marshal through Invoke or BeginInvoke.
                t = new Thread(delegate()
                {
                    _formRef.Show();
                    // Runs a message loop with no main form, so closing the form does not end this
                    // thread; Dispose calls ExitThread for that.
                    Application.Run();
                });

                // Run the form in STAThread!!
                t.SetApartmentState(ApartmentState.STA);
                // The message loop never ends by itself, so it must not keep the host process alive.
                t.IsBackground = true;

                //Start the thread
                t.Start();

                //Wait for it to start so that that the program doesn't hang when we return

                do
                {
                    // Waits until the form thread owns the window, so that Invoke runs there, after Load.
                    System.Threading.Thread.Sleep(10);
                }
                while (!_formRef.InvokeRequired);
            }
            else
            {
                // Invoke needs a created window handle, so this branch relies on the form having
                // been shown once already.
                _formRef.Invoke(new MethodInvoker(
                    delegate()
                    {
                        _formRef.Visible = true;
                        _formRef.picture1.Invalidate();
                    }));
            }



            //If specified, activate the window
            if (Show && !_formRef.IsDisposed && _formRef != null)
            {
                _formRef.Invoke(new MethodInvoker(
                    delegate()
                    {
                        if (_formRef.WindowState == FormWindowState.Minimized)
                            _formRef.WindowState = FormWindowState.Normal;
                        // Toggling TopMost on and back brings the window to the front without
                        // leaving it always on top.
                        bool temp = _formRef.TopMost;
                        _formRef.TopMost = true;
                        _formRef.TopMost = temp;
                    }));
            }


        }

        /// <summary>
        /// Closes the form
        /// </summary>
        public void CloseForm()
        {
            if (_formRef != null && !_formRef.IsDisposed)
            {
                _formRef.Invoke(new MethodInvoker(delegate()
                {
                    _formRef.Visible = false;
                }));
            }
        }

        /// <summary>
        /// Adds a spot record to the form, using a delegate so it can be properly invoked in the appropriate thread.
        /// </summary>
        /// <param name="sr"></param>
        public void AddSpot(spotRec sr)
        {
            if (_formRef != null && !_formRef.IsDisposed)
            {
                // BeginInvoke queues the spot and returns at once, so the host does not wait on
                // the map thread; spots are added in call order.
                _formRef.BeginInvoke(new delAddSpot(delegate(spotRec s)
                {
                    _formRef.addSpot(s);
                }), sr);
            }

        }

        /// <summary>
        /// Changes the Lat/Lon here and refreshes the Map form.
        /// </summary>
        /// <param name="Lat"></param>
        /// <param name="Lon"></param>
        public void Draw(double Lat, double Lon)
        {
            if (_formRef != null && !_formRef.IsDisposed)
            {
                _formRef.BeginInvoke(new delNoParms(delegate()
                {

                    _formRef.myConfig.LatHere = Lat;
                    _formRef.myConfig.LonHere = Lon;
                    // Saves the new home location so it is kept past this session.
                    _formRef.myConfig.WriteKeysToConfig();

                    _formRef.isResize = true;
                    // Setting isResize before calling the resize handler directly makes the form
                    // rebuild its buffers as if the user had resized it.
                    _formRef.Form1_ResizeEnd(null, null);

                    _formRef.w.LatHere = Lat;
                    _formRef.w.LonHere = Lon;
                    _formRef.LoadMap(true);

                }));   //end of define our delegate type


            } //end of check...
        } //end of Draw


        /// <summary>
        /// Sets the curve parameters and destination for the map.
        /// </summary>
        /// <param name="lat">Latitude of desired destination</param>
        /// <param name="lon">Longitude of desired destination</param>
        public void DrawPath(double lat, double lon)
        {
            if (_formRef != null && !_formRef.IsDisposed)
            {
                _formRef.BeginInvoke(new delNoParms(delegate()
                {
                    // LatLon is a struct, so it is copied out, changed and written back whole.
                    LatLon temp = _formRef._destination; // the form's destination
                    temp.Lat = lat;
                    temp.Lon = lon;
                    _formRef._destination = temp;
                    this._formRef.picture1.Invalidate();
                }));
            }
        }

        /// <summary>
        /// Disposes of the form.
        /// </summary>
        public void Dispose()
        {
            if (_formRef != null && !_formRef.IsDisposed)
            {
                _formRef.Invoke(new MethodInvoker(
                    delegate()
                    {
                        // Both buffers are disposed on the form's own thread before Close, so no
                        // paint can use them afterwards.
                        _formRef.backgroundBuffer.Dispose();
                        _formRef.displayBuffer.Dispose();
                        _formRef.Close();
                        _formRef.Dispose();
                        // Runs on the form's thread, so it ends that thread's message loop.
                        Application.ExitThread();
                    }
                ));
            }



        }



        private delegate void delAddSpot(spotRec sr);
        private delegate void delNoParms();




        //COMServer Class
    }
    //End namespace
}
