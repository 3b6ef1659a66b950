/*
 * Checks that CPatternsLib writes a test error to the log file named in InitError, reports it
 * through ErrorOccurred, and clears it with ResetError.
 */
using System;
using System.IO;
using Xunit;

namespace VTPatterns80.Tests
{
    /// <summary>The library's front class passes error-log setup and checks on to the program's log.</summary>
    public class PatternsLibTests
    {
        [Fact]
        public void TestErrorHandlingIsLoggedWhereInitErrorSaysAndReset()
        {
            // Each run gets a new folder under the temp path, so a log left by another run cannot
            // satisfy the Contains check.
            string sDir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(sDir);
            CPatternsLib oLib = new CPatternsLib();

            oLib.InitError(sDir, "Patterns.Log");
            oLib.TestErrorHandling(false);

            Assert.True(oLib.ErrorOccurred());
            Assert.Contains("Testing error handling", File.ReadAllText(Path.Combine(sDir, "Patterns.Log")));
            oLib.ResetError();
            Assert.False(oLib.ErrorOccurred());
        }
    }
}
