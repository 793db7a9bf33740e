/*
 * Starts a ProgressClass marquee and finds the frmProg window it opens by comparing the open forms
 * before and after the call. From the test thread it then polls until the window shows the
 * expected caption, closes, or reports a cancel. Each wait fails the test after 20 seconds instead
 * of hanging.
 */
using System;
using System.Diagnostics;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using NUnit.Framework;

namespace SybeVik.Tests
{
    /// <summary>
    /// The marquee window that ProgressClass runs on its own thread, watched from the test thread.
    /// </summary>
    [TestFixture, NonParallelizable]
    public class ProgressClassTests
    {
        /// <summary>
        /// Polls every 20 ms, and the assertion inside the loop ends a wait that never succeeds.
        /// </summary>
        private static void WaitUntil(Func<bool> condition, string what)
        {
            var clock = Stopwatch.StartNew();
            while (!condition())
            {
                Assert.That(clock.Elapsed.TotalSeconds, Is.LessThan(20), what);
                Thread.Sleep(20);
            }
        }

        private static frmProg StartMarquee(ProgressClass progress)
        {
            // Forms open before the call are left out, so a window left by an earlier test is not
            // picked up.
            var before = Application.OpenForms.OfType<frmProg>().ToList();
            progress.StartMarquee();
            frmProg form = null;
            // The assignment inside the lambda keeps the found form for the return.
            WaitUntil(() => (form = Application.OpenForms.OfType<frmProg>().Except(before).FirstOrDefault()) != null, "the window did not show");
            return form;
        }

        [Test]
        public void MarqueeShowsTheCaptionChangesItAndEndsOnStop()
        {
            var progress = new ProgressClass("Scanning the index");
            frmProg form = StartMarquee(progress);
            // Single fails the test unless the window holds exactly one Label.
            Label label = form.Controls.OfType<Label>().Single();
            WaitUntil(() => label.Text == "Scanning the index", "the caption was not shown");
            // The caption is set from this thread, and the wait checks that it reached the label
            // on the window's thread.
            progress.Caption = "Writing the report";
            WaitUntil(() => label.Text == "Writing the report", "the caption did not change");
            progress.StopMarquee();
            WaitUntil(() => form.IsDisposed, "StopMarquee did not close the window");
        }

        [Test]
        public void CancelSetsCancelledOP()
        {
            var progress = new ProgressClass("Scanning the index");
            frmProg form = StartMarquee(progress);
            Button cancel = form.Controls.OfType<Button>().Single();
            Assert.That(progress.CancelledOP, Is.False);
            // The click is made on the window's own thread, as a user's would be.
            cancel.Invoke(new MethodInvoker(cancel.PerformClick));
            WaitUntil(() => progress.CancelledOP, "Cancel was not seen");
            // Cancel alone must also end the marquee, not only set the flag.
            WaitUntil(() => !progress.MarqueeRunning, "the marquee still counts as running");
        }
    }
}
