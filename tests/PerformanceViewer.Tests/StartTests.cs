using System.Windows.Forms;
using DatabaseHealthComponents;
using Xunit;

namespace PerformanceViewer.Tests
{
    public class StartTests
    {
        [Fact]
        public void J70_StartShowsTheConnectDialogWithTheArgumentAndCancelCloses()
        {
            string serverShown = null;
            var clock = System.Diagnostics.Stopwatch.StartNew();
            // ready always returns false, so the run ends only when the viewer closes or the time
            // limit passes.
            var seen = ViewerAtTheScreen.Run("127.0.0.1,14999", f =>
            {
                var connect = f as ConnectToSqlServer;
                if (connect == null) return;
                serverShown = connect.GetServerName();
                ViewerAtTheScreen.ClickButton(f, "Cancel_Button");
            }, viewer => false);

            // The viewer closed on Cancel, not on the run's 25 second limit.
            Assert.True(clock.Elapsed.TotalSeconds < 20);
            Assert.Equal(new[] { "PerformanceViewer", "ConnectToSqlServer" }, seen);
            Assert.Equal("127.0.0.1,14999", serverShown);
        }
    }
}
