using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Reflection;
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
        /// <summary>
        /// Clicks are posted, as a user's are, so the timer never runs inside the dialog's loop.
        /// </summary>
        public static void ClickButton(Form f, string name)
        {
            f.BeginInvoke((MethodInvoker)((Button)f.Controls.Find(name, true)[0]).PerformClick);
        }

        /// <summary>
        /// A control or menu item of the form, by its designer field's name.
        /// </summary>
        public static T Find<T>(Form f, string name) where T : class
        {
            return f.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f) as T;
        }

        /// <summary>
        /// A step that clicks the viewer's menu item of that (designer) name; the click is posted,
        /// as a user's is, so a dialog it opens runs outside the timer.
        /// </summary>
        public static Func<Form, bool> ClickMenu(string name)
        {
            return v =>
            {
                var item = Find<ToolStripItem>(v, name);
                v.BeginInvoke((MethodInvoker)item.PerformClick);
                return true;
            };
        }

        /// <summary>
        /// A ready test that runs the steps in turn while no other window is open, each until it
        /// returns true; ready after the last.
        /// </summary>
        public static Func<global::PerformanceViewer.PerformanceViewer, bool> Steps(params Func<Form, bool>[] steps)
        {
            int i = 0;
            return v =>
            {
                if (Application.OpenForms.Count == 1 && steps[i](v)) i++;
                return i == steps.Length;
            };
        }

        /// <summary>
        /// Runs a scenario (a static method "Class.Method" of this assembly that starts the viewer
        /// once) in a new process; fails with what the scenario threw.
        /// </summary>
        public static void StartInNewProcess(string scenario, params string[] args)
        {
            string self = new Uri(typeof(ViewerAtTheScreen).Assembly.CodeBase).LocalPath;
            var psi = new ProcessStartInfo("mono", string.Join(" ", new[] { self, scenario }.Concat(args).Select(a => "\"" + a + "\"")))
            { UseShellExecute = false, RedirectStandardError = true };
            using (var p = Process.Start(psi))
            {
                string errors = p.StandardError.ReadToEnd();
                p.WaitForExit();
                Xunit.Assert.True(p.ExitCode == 0, scenario + " failed: " + errors);
            }
        }

        [STAThread]
        public static void Main(string[] args)
        {
            try
            {
                string[] names = args[0].Split('.');
                typeof(ViewerAtTheScreen).Assembly.GetType("PerformanceViewer.Tests." + names[0])
                    .GetMethod(names[1], BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic)
                    .Invoke(null, args.Skip(1).ToArray());
                Environment.Exit(0);
            }
            catch (TargetInvocationException ex)
            {
                Console.Error.WriteLine(ex.InnerException);
                Environment.Exit(1);
            }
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
