/*
 * Tests the neural network solver and its error library through their public calls. The training
 * tests build a seeded two-input pattern and point the shared modMain.goProcess at a counting
 * fake. They then check how many epochs, events and queue pauses each training mode produces, and
 * how the trained network predicts new points. The history test writes a small Jet database in a
 * fresh temp folder and checks which stored rows are read for a symbol and date. The last test
 * drives the library's error flag and its log file.
 */
using System;
using System.IO;
using VTBase80;
using Xunit;

namespace VTNeuralNetworkSolver80.Tests
{
	public class NeuralNetworkTests
	{
		// The program's process status, as the core hands it to long jobs: counts what the network asks of it.
		private class CountingProcess : IOTProcessStatus
		{
			/// <summary>
			/// Counters bumped by DoEvents and PauseQueue; the tests compare them with epoch and
			/// pause counts. Every other member is an empty body or a plain auto-property.
			/// </summary>
			public int nDoEvents, nPauses;
			public void ProcessError(string s) { }
			public string ProcessMajor { get; set; }
			public float ProcessPercent { get; set; }
			public float ProcessMinorPercent { get; set; }
			public bool ProcessIsDone { get; set; }
			public bool ProcessIsCanceled { get; set; }
			public bool ProcessIsCancelable { get; set; }
			public void CancelProcess() { }
			public string GameSymbol { get; set; }
			public void PauseQueue(bool bPause) { nPauses++; }
			public void DoEvents(bool bPauseQueue) { nDoEvents++; }
			public void PauseDataServer(bool bPause) { }
			public void AnalyzeTime(int n) { }
			public void PatternsTime(int n) { }
			public void DebugStats(string s) { }
			public void RTTimeSinceLastUpdate(int n) { }
		}

		// Two inputs; the target is +1 above the line a + b = 0 and -1 below it.
		private static void MakePattern(int nCount, out float[,] afData, out float[] afTarget)
		{
			// A fixed seed gives the same points on every run, so the certainty threshold and the
			// predictions are repeatable.
			var oRandom = new Random(7);
			afData = new float[nCount, 2];
			afTarget = new float[nCount];
			for (int i = 0; i < nCount; i++)
			{
				// NextDouble is in [0, 1), so each input lands in [-1, 1); for example, 0.85
				// becomes 0.7.
				afData[i, 0] = (float)(oRandom.NextDouble() * 2 - 1);
				afData[i, 1] = (float)(oRandom.NextDouble() * 2 - 1);
				// For example, (0.7, 0.4) sums to 1.1 and gets +1, while (-0.5, -0.6) gets -1; a
				// point with a sum of exactly 0 also gets -1.
				afTarget[i] = afData[i, 0] + afData[i, 1] > 0 ? 1 : -1;
			}
		}

		private static CNeuralNetwork NewNetwork(int nEpochs)
		{
			var oNetwork = new CNeuralNetwork { NumInputs = 2 };
			oNetwork.InitializeSettings();
			oNetwork.NumEpochs = nEpochs;
			oNetwork.InitializeNetwork();
			return oNetwork;
		}

		[Fact]
		public void BatchTrainingLearnsSeparablePatternAndPredicts()
		{
			var oProcess = new CountingProcess();
			// goProcess is a static shared by all tests, so each test sets its own fake before
			// training.
			modMain.goProcess = oProcess;
			MakePattern(40, out var afData, out var afTarget);
			var oNetwork = NewNetwork(100);
			int nEvents = 0;
			oNetwork.BTRunEvent += (nEpoch, afSoFar) => nEvents++;

			float[] afCertainty = null, afValidation = null, afGeneralization = null;
			int nLastEpoch = 0;
			// The ref arrays start null and are filled by the call; afCertainty is then indexed at
			// nLastEpoch (100), so it must hold at least 101 entries.
			bool bCutShort = oNetwork.PerformBatchTrain(afData, afTarget, null, null, null, null, ref afCertainty, ref afValidation, ref afGeneralization, ref nLastEpoch, false, true, "GA1", "SYM", DateTime.Today, 0);

			Assert.False(bCutShort);
			Assert.Equal(100, nLastEpoch);
			Assert.Equal(100, nEvents);
			// One BTRunEvent and one DoEvents call are expected per epoch, which is 100 each.
			Assert.Equal(100, oProcess.nDoEvents);
			Assert.True(afCertainty[nLastEpoch] >= 90, "certainty " + afCertainty[nLastEpoch]);
			// Points the network never saw, one on each side of the line.
			Assert.True(oNetwork.RunNetwork(new float[] { 0.7f, 0.4f }) > 0);
			Assert.True(oNetwork.RunNetwork(new float[] { -0.5f, -0.6f }) < 0);
		}

		[Fact]
		public void OnlineTrainingTrainsEachSampleAndStopsWhenWeightsDiverge()
		{
			var oProcess = new CountingProcess();
			modMain.goProcess = oProcess;
			MakePattern(20, out var afData, out var afTarget);
			var oNetwork = NewNetwork(1);
			int nSteps = 0;
			oNetwork.OTRunEvent += nSample => nSteps++;

			Assert.False(oNetwork.PerformOnlineTrain(afData, afTarget));
			// Only one epoch is set, yet 200 OTRunEvent calls are expected for 20 samples, which
			// is 10 per sample.
			Assert.Equal(20 * 10, nSteps);
			Assert.Equal(1, oProcess.nPauses);

			// A sample without a value turns the weights into NaN: training stops and says so.
			afData[3, 0] = float.NaN;
			// The same network is trained again; the true result marks the stop, and
			// CheckConvergence then reports false.
			Assert.True(oNetwork.PerformOnlineTrain(afData, afTarget));
			Assert.False(oNetwork.CheckConvergence());
		}

		[Fact]
		public void StoredHistoryIsReadForTheSymbolUpToTheDate()
		{
			// A Guid in "N" form (32 hex digits, no dashes) gives each run its own folder and
			// database file.
			string sDir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(sDir);
			string sPath = Path.Combine(sDir, "Strategy.vts");
			VCheck.modGlobals.goDBEngine.CreateDatabase(sPath, ";LANGID=0x0409;CP=1252;COUNTRY=0").Close();
			var oConn = new VTUtility80.CADOConnection("Provider=\"Microsoft.Jet.OLEDB.4.0\";Data Source=" + sPath);
			oConn.Open();
			oConn.ExecuteNonQuery("CREATE TABLE [NN1_Info-L] ([Symbol] TEXT(20), [Date] DATE, [Individual] INT, [Epoch] INT, [Certainty] FLOAT, [ValidationCertainty] FLOAT)");
			// Jet date literals read month first, so #01/10/2024# is 10 January 2024.
			oConn.ExecuteNonQuery("INSERT INTO [NN1_Info-L] VALUES ('SYM', #01/10/2024#, 0, 1, 51, 50)");
			oConn.ExecuteNonQuery("INSERT INTO [NN1_Info-L] VALUES ('SYM', #01/11/2024#, 0, 2, 62, 55)");
			oConn.ExecuteNonQuery("INSERT INTO [NN1_Info-L] VALUES ('SYM', #07/01/2024#, 0, 3, 70, 60)");
			oConn.ExecuteNonQuery("INSERT INTO [NN1_Info-L] VALUES ('OTHER', #01/10/2024#, 0, 9, 99, 99)");
			oConn.Close();

			var oNetwork = new CNeuralNetwork();
			// Epochs stored for SYM up to the end of June: the July row and the other symbol are left out.
			Assert.Equal(2, oNetwork.GetNoOfIterations(sPath, "NN1", true, "SYM", new DateTime(2024, 6, 30), 0));
			// The same query with the flag false is expected to find nothing in this database.
			Assert.Equal(0, oNetwork.GetNoOfIterations(sPath, "NN1", false, "SYM", new DateTime(2024, 6, 30), 0));
			float[] afCertainty = new float[3], afValidation = new float[3];
			oNetwork.GetInfo(sPath, "NN1", true, "SYM", new DateTime(2024, 6, 30), 0, ref afCertainty, ref afValidation);
			// The array index is the Epoch column: epoch 1 gives 51 at index 1, epoch 2 gives 62
			// at index 2, and index 0 keeps its 0.
			Assert.Equal(new float[] { 0, 51, 62 }, afCertainty);
		}

		[Fact]
		public void LibraryErrorHandlingLogsAndResets()
		{
			string sDir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(sDir);
			var oLib = new CNeuralNetworkLib();
			oLib.InitError(sDir, "NN.Log");
			Assert.False(oLib.ErrorOccurred());

			// With false, the call is expected to set the error flag and append "ERROR -2: Testing
			// error handling" to NN.Log in the folder given to InitError.
			oLib.TestErrorHandling(false);
			Assert.True(oLib.ErrorOccurred());
			string sLog = File.ReadAllText(Path.Combine(sDir, "NN.Log"));
			Assert.Contains("ERROR -2: Testing error handling", sLog);

			oLib.ResetError();
			Assert.False(oLib.ErrorOccurred());
		}
	}
}
