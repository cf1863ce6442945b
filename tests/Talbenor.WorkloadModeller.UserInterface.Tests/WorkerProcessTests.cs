/*
 * Starts copies of the sleep program named as the modeller and as a route-cost worker, checks that
 * the helper count includes only the worker while still reporting the modeller open, and that
 * aborting stops only the worker.
 */
using System;
using System.Diagnostics;
using System.IO;
using Xunit;

namespace Talbenor.WorkloadModeller.UserInterface.Tests
{
    /// <summary>
    /// The counting and aborting of the route-cost workers, on processes this test starts under
    /// the workers' names.
    /// </summary>
    public class WorkerProcessTests
    {
        private static Process StartAs(string folder, string name)
        {
            string file = Path.Combine(folder, name);
            // Running a copy gives the process this file's name, so a 60-second sleep stands in
            // for that program.
            File.Copy("/bin/sleep", file);
            return Process.Start(new ProcessStartInfo(file, "60") { UseShellExecute = false });
        }

        [Fact]
        public void WorkersAreCountedAndAbortedAndTheModellerIsOnlyReported()
        {
            string folder = Path.Combine(Path.GetTempPath(), "wmproc-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            Process modeller = StartAs(folder, "WorkloadModeller9");
            Process worker = StartAs(folder, "WMExpressions9");
            try
            {
                Assert.Equal(1, AppHelpers.CountHelperProcesses(out bool modellerOpen));
                Assert.True(modellerOpen);

                Assert.Equal(1, AppHelpers.KillHelperProcesses());
                // The recount must wait for the kill to land, or it would still see the worker.
                Assert.True(worker.WaitForExit(10000));
                Assert.Equal(0, AppHelpers.CountHelperProcesses(out modellerOpen));
                Assert.True(modellerOpen);
                Assert.False(modeller.HasExited);
            }
            finally
            {
                // Runs even after a failed assertion, so no copy outlives the test or blocks the
                // folder's deletion.
                foreach (Process p in new[] { modeller, worker })
                {
                    if (!p.HasExited)
                    {
                        p.Kill();
                    }
                    p.WaitForExit();
                }
                Directory.Delete(folder, true);
            }
        }
    }
}
