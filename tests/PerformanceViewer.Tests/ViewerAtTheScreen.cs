using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Windows.Forms;

namespace PerformanceViewer.Tests
{
    /// <summary>
    /// Runs PerformanceViewer as Main does (Application.Run of a new viewer with the server
    /// argument) on a UI thread of its own, and answers each window that opens as a user would.
    /// </summary>
    static class ViewerAtTheScreen
    {
        public static void ClickButton(Form f, string name)
        {
            ((Button)f.Controls.Find(name, true)[0]).PerformClick();
        }

        /// <summary>
        /// Every 200 ms each open window other than the viewer goes to answer; once ready holds
        /// the viewer is closed. Returns the type names of the windows seen, in order.
        /// </summary>
        public static List<string> Run(string argument, Action<Form> answer, Func<global::PerformanceViewer.PerformanceViewer, bool> ready, int timeoutSeconds = 25)
        {
            var seen = new List<string>();
            Exception failure = null;
            var ui = new Thread(() =>
            {
                try
                {
                    var viewer = new global::PerformanceViewer.PerformanceViewer(argument);
                    var started = DateTime.Now;
                    var timer = new System.Windows.Forms.Timer { Interval = 200 };
                    timer.Tick += (s, e) =>
                    {
                        foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
                        {
                            if (!seen.Contains(f.GetType().Name)) seen.Add(f.GetType().Name);
                            if (f != viewer && f.Visible) answer(f);
                        }
                        if (viewer.IsDisposed) { timer.Stop(); return; }
                        if ((viewer.Visible && ready(viewer)) || (DateTime.Now - started).TotalSeconds > timeoutSeconds)
                        {
                            timer.Stop();
                            viewer.Close();
                        }
                    };
                    timer.Start();
                    Application.Run(viewer);
                    timer.Dispose();
                }
                catch (Exception ex) { failure = ex; }
            });
            ui.SetApartmentState(ApartmentState.STA);
            ui.Start();
            ui.Join();
            if (failure != null) throw new Exception(failure.Message, failure);
            return seen;
        }
    }
}
