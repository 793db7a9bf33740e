/*
 * Shows a progress form, in either value mode or marquee mode, and gives callers thread-aware
 * access to its caption, range, value, visibility and cancel state. SetValueMode builds and shows
 * the form on the calling thread. StartMarquee instead starts a thread that builds the form and
 * animates it in a loop until StopMarquee clears the shared running flag or the form reports a
 * cancel. Members that reach the form need one of these two calls to have created it first.
 * Cross-thread access to the label, button or visibility is marshalled through the StdSubNoParams
 * delegate.
 */
#pragma warning disable 1591

namespace SybeVik
{
    public class ProgressClass
    {
        /// <summary>
        /// Written into the label when the form is built, and copied again by the marquee loop
        /// whenever it differs from the label text.
        /// </summary>
        private string m_Caption = "Initializing...";
        /// <summary>
        /// Null until SetValueMode or MarqueeThread assigns it; Visible, the range and value
        /// members and CancelledOP dereference it with no null check.
        /// </summary>
        private frmProg m_Prog;
        private bool m_BringToFront = false;
        /// <summary>
        /// Shared between the caller and the marquee thread: StopMarquee or a cancel clears it, and
        /// that ends the loop.
        /// </summary>
        private bool m_MarqueeRunning = false;
        private bool m_CancelledOp = false;

        /// <summary>
        /// Parameterless delegate used to run the private helpers on the thread that owns the
        /// form's controls.
        /// </summary>
        private delegate void StdSubNoParams();

        public ProgressClass()
        {
            m_CancelledOp = false;
        }

        public ProgressClass(string szCaption)
        {
            m_CancelledOp = false;
            m_Caption = szCaption;
        }

        public bool Visible
        {
            get
            {
                return m_Prog.Visible;
            }
            // Set the visible state of the form.
            set
            {
                // If there is a possibility that the call is from another thread...
                if (m_Prog.InvokeRequired)
                {
                    // BeginInvoke queues the change and returns at once, so the form may not have
                    // changed state yet when the setter returns.
                    if (!value)
                    {
                        m_Prog.BeginInvoke(new StdSubNoParams(HideForm));
                    }
                    else
                    {
                        m_Prog.BeginInvoke(new StdSubNoParams(ShowForm));
                    }
                }
                else
                {
                    m_Prog.Visible = value;
                }
            }
        }

        private void HideForm()
        {
            m_Prog.Visible = false;
        }

        private void ShowForm()
        {
            m_Prog.Visible = true;
        }

        public bool KeepAtFront
        {
            get { return m_BringToFront; }
            set { m_BringToFront = value; }
        }

        public string Caption
        {
            set
            {
                m_Caption = value;
                if (m_Prog != null)
                {
                    // Invoke blocks until UpdateFormLabel has run on the label's thread; any
                    // exception it raises is swallowed, so only m_Caption is certain to hold the
                    // new text.
                    if (m_Prog.Label.InvokeRequired)
                    {
                        try
                        {
                            m_Prog.Label.Invoke(new StdSubNoParams(UpdateFormLabel));
                        }
                        catch (System.Exception)
                        {
                        }
                    }
                    else
                    {
                        m_Prog.Label.Text = m_Caption;
                        m_Prog.Label.Refresh();
                    }
                }
            }
            get { return m_Caption; }
        }

        public int MinValue
        {
            // Passed straight through to the progress bar, so whatever range checking that control
            // does applies here.
            set { m_Prog.prog.Minimum = value; }
            get { return m_Prog.prog.Minimum; }
        }

        public int MaxValue
        {
            set { m_Prog.prog.Maximum = value; }
            get { return m_Prog.prog.Maximum; }
        }

        public int Value
        {
            set
            {
                m_Prog.prog.Value = value;
                // Repaints the bar at once rather than waiting for the next paint message.
                m_Prog.prog.Refresh();
            }
            get { return m_Prog.prog.Value; }
        }

        private void UpdateFormLabel()
        {
            m_Prog.Label.Text = m_Caption;
            m_Prog.Label.Refresh();
        }

        private void RefreshFormLabel()
        {
            m_Prog.Label.Refresh();
        }

        private void RefreshFormButton()
        {
            m_Prog.btnCancel.Refresh();
        }

        public bool MarqueeRunning
        {
            get { return m_MarqueeRunning; }
        }

        public bool CancelledOP
        {
            // Reads the form's own flag, so it needs m_Prog to be set.
            get { return m_Prog.CancelledOP; }
        }

        public void StartMarquee()
        {
            //Turn on the marquee style
            m_MarqueeRunning = true;
            // Each call starts a new thread, which creates its own form and assigns it to m_Prog.
            System.Threading.Thread marqueeThread = new System.Threading.Thread(MarqueeThread);
            marqueeThread.Start();
        }

        public void StopMarquee()
        {
            m_MarqueeRunning = false;
        }

        public void RefreshLabel()
        {
            if (m_Prog != null)
            {
                // The cross-thread path refreshes only the label; the same-thread path below also
                // refreshes the cancel button.
                if (m_Prog.Label.InvokeRequired)
                {
                    try
                    {
                        m_Prog.Label.Invoke(new StdSubNoParams(RefreshFormLabel));
                    }
                    catch (System.Exception)
                    {
                    }
                }
                else
                {
                    m_Prog.Label.Refresh();
                    m_Prog.btnCancel.Refresh();
                }
            }
        }

        public void RefreshCancelButton()
        {
            if (m_Prog != null)
            {
                if (m_Prog.btnCancel.InvokeRequired)
                {
                    try
                    {
                        m_Prog.btnCancel.Invoke(new StdSubNoParams(RefreshFormButton));
                    }
                    catch (System.Exception)
                    {
                    }
                }
                else
                {
                    m_Prog.btnCancel.Refresh();
                }
            }
        }

        internal void SetValueMode()
        {
            //Turn on the value style
            m_Prog = new frmProg();
            m_Prog.prog.Mode = GSProgressBar.GSPB_MODES.GS_VALUE;
            // Centres the form on the screen; with a 1920x1080 screen and a 400x150 form, x is 960
            // - 200 = 760 and y is 540 - 75 = 465.
            m_Prog.Location = new System.Drawing.Point((int)System.Math.Round(My.MyProject.Computer.Screen.Bounds.Width / 2.0 - m_Prog.Width / 2.0),
                (int)System.Math.Round(My.MyProject.Computer.Screen.Bounds.Height / 2.0 - m_Prog.Height / 2.0));
            m_Prog.Label.Text = m_Caption;
            m_Prog.Show();
            // Runs on the thread that created the form, so it takes the direct path and repaints
            // the label and the button.
            RefreshLabel();
        }

        internal void Close()
        {
            m_Prog.Close();
        }

        /// <summary>
        /// Runs on the thread started by StartMarquee and owns the marquee form for as long as the
        /// loop runs.
        /// </summary>
        private void MarqueeThread()
        {
            //Turn on the marquee style
            m_Prog = new frmProg();

            //Set position of Progress bar
            m_Prog.KeepOnTop = true;
            m_Prog.prog.Mode = GSProgressBar.GSPB_MODES.GS_MARQUEE;
            m_Prog.Location = new System.Drawing.Point((int)System.Math.Round(My.MyProject.Computer.Screen.Bounds.Width / 2.0 - m_Prog.Width / 2.0), (int)System.Math.Round(My.MyProject.Computer.Screen.Bounds.Height / 2.0 - m_Prog.Height / 2.0));
            m_Prog.Label.Text = m_Caption;
            m_Prog.Show();
            // Sets the bar moving; UpdateMarquee in the loop then advances it about every 5 ms.
            m_Prog.prog.StartMarquee(0);
            m_Prog.btnCancel.Refresh();

            while (m_MarqueeRunning)
            {
                System.Threading.Thread.Sleep(5);
                m_Prog.prog.UpdateMarquee();
                // Ends the marquee without closing the form, leaving it to whoever reads CancelledOP.
                if (m_Prog.CancelledOP)
                {
                    // Sets the internal flag and clears m_MarqueeRunning, so MarqueeRunning
                    // reports false once the user has cancelled.
                    m_CancelledOp = true;
                    m_MarqueeRunning = false;
                    return;
                }
                // Polling here lets the Caption setter change the label text without invoking onto
                // this thread.
                if (m_Caption != m_Prog.Label.Text)
                {
                    m_Prog.Label.Text = m_Caption;
                }
            }
            // Reached only after StopMarquee; a failure while closing is ignored so that the
            // thread still ends quietly.
            try
            {
                m_Prog.Close();
            }
            catch (System.Exception)
            {
            }
        }
    }



}

#pragma warning restore 1591
