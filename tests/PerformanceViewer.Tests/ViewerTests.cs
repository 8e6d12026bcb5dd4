using System;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using DatabaseHealth2;
using DatabaseHealthComponents;
using Xunit;
using static PerformanceViewer.Tests.ViewerAtTheScreen;

namespace PerformanceViewer.Tests
{
    /// <summary>
    /// The viewer against the SQL Server stand-in (tests/data/viewer.data), each start in a process
    /// of its own.
    /// </summary>
    public class ViewerTests
    {
        /// <summary>
        /// A user who keeps the server shown and logs in with SQL Server Authentication.
        /// </summary>
        static void LogIn(Form f)
        {
            var connect = f as ConnectToSqlServer;
            if (connect == null) return;
            // Index 1 is taken as SQL Server Authentication.
            connect.AuthTypeDropdown.SelectedIndex = 1;
            if (connect.UserNameTextbox.Text == "") connect.UserNameTextbox.Text = "sa";
            connect.PasswordTextbox.Text = "secret";
            ClickButton(f, "OK_Button");
        }

        static Func<Form, bool> ListShows(string list, string start)
        {
            // Only the first item is checked, by prefix; an empty list gives false, so the step is
            // tried again on the next tick.
            return v => Find<ListBox>(v, list).Items.Count > 0 && Find<ListBox>(v, list).Items[0].ToString().StartsWith(start);
        }

        /// <summary>
        /// A step that raises the missing index's cost in the stand-in's data (read again before the
        /// next poll) once the list shows start.
        /// </summary>
        static Func<Form, bool> CostRisesAfter(string start, string dataPath, string from, string to)
        {
            return v =>
            {
                if (!ListShows("MissingIndexesListBox", start)(v)) return false;
                // Only a value standing alone in a table cell changes: with from 1000 and to 1200,
                // "| 1000 |" becomes "| 1200 |". Because the step first waits for start, the
                // viewer has polled the old cost before it rises.
                File.WriteAllText(dataPath, File.ReadAllText(dataPath).Replace("| " + from + " |", "| " + to + " |"));
                return true;
            };
        }

        static void Remember(string server, string authType, string user)
        {
            // The saved settings are loaded first, so Save writes these three values along with
            // whatever the file already holds.
            var settings = new MyXmlSettingsFile();
            settings.Reload();
            settings.SetValue("PerformanceViewerLastConnectedDatabase", server);
            settings.SetValue("PerformanceViewerLastConnectedAuthType", authType);
            settings.SetValue("PerformanceViewerLastConnectedUserName", user);
            settings.Save();
        }

        static void StartWithAnArgument(string server)
        {
            string shown = null;
            Run(server, f =>
            {
                var connect = f as ConnectToSqlServer;
                // Only the first dialog is recorded, and it is read before LogIn changes it:
                // server, auth type and user name joined by spaces.
                if (connect != null && shown == null) shown = connect.GetServerName() + " " + connect.GetAuthType() + " " + connect.GetUserName();
                LogIn(f);
            }, Steps(ListShows("blockingQueriesListBox", "-- blockAmount")));
            Assert.Equal(server + " 1 amy", shown);
        }

        [Fact]
        public void J65_TheArgumentIsPrefilledWithTheSavedLoginAndMonitoringStarts()
        {
            using (var sql = new StandIn("viewer.data"))
            {
                Remember("127.0.0.1,1", "1", "amy");
                StartInNewProcess("ViewerTests.StartWithAnArgument", sql.Server);
                var settings = new MyXmlSettingsFile();
                settings.Reload();
                Assert.Equal(sql.Server, settings.GetValue("PerformanceViewerLastConnectedDatabase"));
                Assert.Contains("login: user 'amy'", sql.Log());
            }
        }

        static void CostsAreSummed(string server, string dataPath)
        {
            string details = null;
            // The cost starts at 1000 with nothing listed. Raising it to 1200 lists a rise of 200,
            // and raising it to 1500 adds 300, so the entry should read cost 500, the sum of both
            // rises. The third step selects that entry through an assignment that always compares
            // equal to 0. The fourth step reads the details on a later tick. The run is allowed
            // 100 seconds.
            Run(server, LogIn, Steps(
                CostRisesAfter("No missing indexes yet", dataPath, "1000", "1200"),
                CostRisesAfter("-- cost 200 ", dataPath, "1200", "1500"),
                v => ListShows("MissingIndexesListBox", "-- cost 500 ")(v) && (Find<ListBox>(v, "MissingIndexesListBox").SelectedIndex = 0) == 0,
                v => (details = Find<TextBox>(v, "detailsTextBox").Text) != null), 100);
            Assert.StartsWith("-- cost 500 ", details);
            Assert.Contains("CREATE NONCLUSTERED INDEX [nc_Orders_CustomerId+OrderDate+Total] ON [Sales].[dbo].[Orders]", details);
            Assert.Contains("INCLUDE ([OrderDate], [Total])", details);
        }

        [Fact]
        public void J66_CostRisesBetweenPollsAreSummedAndTheSelectedIndexIsShown()
        {
            using (var sql = new StandIn("viewer.data"))
                StartInNewProcess("ViewerTests.CostsAreSummed", sql.Server, sql.DataPath);
        }

        static void BlockingChain(string server)
        {
            string details = null;
            // Selecting the first entry, the head with blockAmount 2, should show its chain:
            // session 55 run by bob, then 55->61 run by amy.
            Run(server, LogIn, Steps(
                v => ListShows("blockingQueriesListBox", "-- blockAmount 2 ")(v) && (Find<ListBox>(v, "blockingQueriesListBox").SelectedIndex = 0) == 0,
                v => (details = Find<TextBox>(v, "detailsTextBox").Text) != null));
            Assert.StartsWith("-- blockAmount 2 ", details);
            Assert.Contains("55  in database Sales by user bob", details);
            Assert.Contains("55->61  in database Sales by user amy", details);
            Assert.Contains("Blocked Query Details:", details);
        }

        [Fact]
        public void J67_TheBlockingHeadIsListedAndItsChainShownOnSelect()
        {
            using (var sql = new StandIn("viewer.data"))
                StartInNewProcess("ViewerTests.BlockingChain", sql.Server);
        }

        static void ConnectionsAndCpu(string server)
        {
            string cpu = null, connections = null;
            // Waits for at least two chart points and for both labels to change: the CPU label
            // must end with "%" and the connections label must differ from the bare word.
            Run(server, LogIn, Steps(v =>
                Find<DatabaseHealthComponents.ChartsAndGraphs.dbhLineChart>(v, "dbhLineChart1").getCurrentPointCount() >= 2
                && (cpu = Find<Label>(v, "CpuLabel").Text).EndsWith("%")
                && (connections = Find<Label>(v, "ConnectionsLabel").Text) != "Connections"));
            Assert.Equal("Average CPU over last 60 seconds: 37%", cpu);
            Assert.Equal("42 Connections", connections);
        }

        [Fact]
        public void J68_ConnectionCountsArePlottedAndTheCpuLoadShown()
        {
            using (var sql = new StandIn("viewer.data"))
                StartInNewProcess("ViewerTests.ConnectionsAndCpu", sql.Server);
        }

        static void Reports(string server, string dataPath)
        {
            // WebBrowser has no engine under Mono: the HTML is read from the builders the menu items use.
            Func<Form, string, string> built = (v, method) => (string)v.GetType().GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(v, null);
            string blocking = null, missing = null;
            // The single rise from 1000 to 1200 leaves one entry, of cost 200. Each ClickMenu step
            // runs only while no other window is open. The last step calls the private report
            // builders through reflection. The run is allowed 60 seconds.
            Run(server, LogIn, Steps(
                CostRisesAfter("No missing indexes yet", dataPath, "1000", "1200"),
                ListShows("MissingIndexesListBox", "-- cost 200 "),
                ClickMenu("blockingQueryReportToolStripMenuItem"),
                ClickMenu("missingIndexesReportToolStripMenuItem"),
                ClickMenu("fullReportToolStripMenuItem"),
                v => (blocking = built(v, "getBlockingQueriesReport")) != null && (missing = built(v, "getMissingIndexesReport")) != null), 60);
            // "&gt;" is the HTML-escaped ">" of the chain 55->61.
            Assert.Contains("<h2>Block Chain: 55</h2>Database: Sales<br>Login: bob<br>", blocking);
            Assert.Contains("<h3>Block Chain: 55-&gt;61</h3>", blocking);
            Assert.StartsWith("<h1>Missing Indexes</h1><h2>-- cost 200</h2><pre>CREATE NONCLUSTERED INDEX [nc_Orders_CustomerId+OrderDate+Total] \r\nON [Sales].[dbo].[Orders]", missing);
        }

        [Fact]
        public void J69_TheReportMenusBuildHtmlOfBlockingAndMissingIndexes()
        {
            using (var sql = new StandIn("viewer.data"))
                StartInNewProcess("ViewerTests.Reports", sql.Server, sql.DataPath);
        }

        static void StopStartConnectDebugAndAbout(string server)
        {
            var servers = new System.Collections.Generic.List<string>();
            Form dialog = null;
            DateTime shownAt = DateTime.Now, stopped = DateTime.Now;
            // The two counts start unequal, so the equality check below fails unless both reads
            // took place.
            int pointsAfterStop = -1, pointsLater = -2;
            string debug = null;
            bool aboutClosed = false;
            Func<Form, int> points = v => Find<DatabaseHealthComponents.ChartsAndGraphs.dbhLineChart>(v, "dbhLineChart1").getCurrentPointCount();
            // With an empty argument, the test expects each dialog to show the server that the
            // fact saved through Remember.
            Run("", f =>
            {
                // A new dialog is told apart from the last one by reference, and the time it was
                // seen is noted for the login delay.
                if (f is ConnectToSqlServer && f != dialog)
                {
                    dialog = f;
                    shownAt = DateTime.Now;
                    servers.Add(((ConnectToSqlServer)f).GetServerName());
                }
                // A user takes a moment to type the password.
                if (DateTime.Now > shownAt.AddSeconds(2)) LogIn(f);
                // aboutClosed is set when the OK click is posted, not when the box has closed; the
                // last step then lets the run close the viewer.
                if (f is AboutBox1) { ClickButton(f, "OKButton"); aboutClosed = true; }
            }, Steps(
                ListShows("blockingQueriesListBox", "-- blockAmount"),
                v => { Find<Button>(v, "button1").PerformClick(); stopped = DateTime.Now; return true; },
                v => DateTime.Now > stopped.AddSeconds(1) && (pointsAfterStop = points(v)) >= 0,
                v => DateTime.Now > stopped.AddSeconds(5) && (pointsLater = points(v)) >= 0 && Find<Button>(v, "button1").Text == "Start Monitoring",
                v => { Find<Button>(v, "button1").PerformClick(); return true; },
                v => ListShows("blockingQueriesListBox", "-- blockAmount")(v) && points(v) > 0 && Find<Button>(v, "button1").Text == "Stop Monitoring",
                ClickMenu("connectToolStripMenuItem"),
                v => servers.Count == 2 && ListShows("blockingQueriesListBox", "-- blockAmount")(v) && points(v) > 0,
                ClickMenu("debugModeOnToolStripMenuItem"),
                v => Find<TextBox>(v, "DebugTextBox").Visible && (debug = Find<TextBox>(v, "DebugTextBox").Text) != null,
                ClickMenu("aboutToolStripMenuItem"),
                v => aboutClosed), 60);
            // Both the first dialog and the one opened from the Connect menu showed the saved
            // server.
            Assert.Equal(new[] { server, server }, servers);
            // Equal counts read 1 and 5 seconds after the stop mean no points were plotted while
            // monitoring was stopped.
            Assert.Equal(pointsAfterStop, pointsLater);
            Assert.Contains("Debug mode on.", debug);
            Assert.True(aboutClosed);
        }

        [Fact]
        public void J70_StopStartConnectAgainDebugModeAndAbout()
        {
            using (var sql = new StandIn("viewer.data"))
            {
                Remember(sql.Server, "1", "amy");
                StartInNewProcess("ViewerTests.StopStartConnectDebugAndAbout", sql.Server);
            }
        }
    }
}
