/*
 * Trains and checks a feed-forward neural network with one or two hidden layers, and reads its
 * saved per-epoch certainty history from a Jet database table. The setup order is SetBinArray,
 * then InitializeSettings, which runs SetAutomaticSettings to size the network from mnNumInputs,
 * then InitializeNetwork to allocate and randomize the weight arrays. PerformOnlineTrain and
 * PerformBatchTrain then adjust those shared weight fields, and CheckConvergence guards each pass
 * against weights that have become NaN. Every method catches its own exceptions through the same
 * filter, logs them, and returns its default result.
 */
using System;
using System.Runtime.Serialization;
using System.Runtime.InteropServices;

using System.IO;
using System.Diagnostics;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using VTUtility80;
using VTBase80;
using System.Data;

namespace VTNeuralNetworkSolver80
{
	public partial class CNeuralNetwork: ISerializable
	{
		/// <summary>
		/// Always returns true after recording the exception in ProjectData, so that
		/// Information.Err() inside each catch block sees it; whether the exception is caught at
		/// all then rests on FilterNativeException, and if that returns false the exception
		/// propagates.
		/// </summary>
		private static bool SetProjectErrorFilter(Exception exc)
		{
			ProjectData.SetProjectError(exc);
			return true;
		}

		// NUMBER OF ITERATIONS COMPLETED TO DATE, RETURNED
		// RETURNED AS ZERO IF TABLE EMPTY
		public int GetNoOfIterations(string sPath, string sUniqueID, bool bLong, string sSymbol, DateTime dDate, int nIndividual)
		{
			// Stays 0 if an exception is caught and logged, so a failure reads the same as an
			// empty table.
			int nResult = default;
			string nativeStackInfo = string.Empty;
			try
			{
				int nEpoch = default;

				// CONNECT TO THE ATTACHED DATABASE AND CHECK FOR THE TABLE
				CADOConnection oConnection = new CADOConnection("Provider=\"Microsoft.Jet.OLEDB.4.0\";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don\'t Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" + sPath);
				bool bExists;
				oConnection.Open();

				string sSQL;
				// The table name is the caller's ID plus either the long or the short info suffix,
				// so each direction keeps its own history.
				string sTable = sUniqueID + Conversions.ToString(Interaction.IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE));
				bExists = oConnection.TableExists(sTable);

				// A fixed tick count passed to AddWhereStatement as the import date; GetInfo
				// builds the same value so both methods select the same rows.
				DateTime dImportDate = new DateTime(Conversions.ToLong("621355968000000000"));

				if (bExists)
				{
					// GET A LIST OF THE ITERATIONS TO THIS POINT
					sSQL = "SELECT * FROM [" + sTable.Replace("]", "") + "]";
					// Ascending Epoch order means the loop below ends on the highest matching
					// epoch.
					sSQL += AddWhereStatement(sSymbol, dImportDate, dDate, nIndividual, false);
					sSQL += " ORDER BY Epoch ASC";

					DataTable oDataTable = oConnection.GetDataTable(sSQL, sTable);

					// A null table returns 0 at once, and the connection is not closed on this
					// path.
					if (oDataTable is null)
					{
						return 0;
					}

					// Each row overwrites nEpoch, so the result is the last row's epoch, e.g. rows
					// with epochs 1 to 37 give 37; a table with no matching rows leaves it at 0.
					for (int i = 0; i <= oDataTable.Rows.Count - 1; i++)
					{
						nEpoch = Conversions.ToInteger(oDataTable.Rows[i]["Epoch"]);
					}

					oDataTable.Dispose();
					oDataTable = null;
				}
				else
				{
					nEpoch = 0;
				}


				oConnection.Close();
				oConnection.Dispose();

				nResult = nEpoch;
			}
			catch (Exception exc) when (SetProjectErrorFilter(exc) && modOTError.FilterNativeException(IntPtr.Zero, ref nativeStackInfo))
			{
				modOTError.LogError(exc, Information.Err().Number, Information.Err().Description, exc.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + nativeStackInfo, false);
				ProjectData.ClearProjectError();
			}

			return nResult;
		}

		// WRITE THE STORED CERTAINTY HISTORY INTO THE ARRAYS
		public void GetInfo(string sPath, string sUniqueID, bool bLong, string sSymbol, DateTime dDate, int nIndividual, ref float[] afCertainty, ref float[] afCertaintyValidation)
		{
			string nativeStackInfo = string.Empty;
			try
			{
				// CONNECT TO THE ATTACHED DATABASE AND CHECK FOR THE TABLE
				CADOConnection oConnection = new CADOConnection("Provider=\"Microsoft.Jet.OLEDB.4.0\";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don\'t Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" + sPath);
				DateTime dImportDate = new DateTime(Conversions.ToLong("621355968000000000"));
				oConnection.Open();

				string sSQL;
				string sTable = sUniqueID + Conversions.ToString(Interaction.IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE));

				// GET A LIST OF THE ITERATIONS TO THIS POINT
				sSQL = "SELECT * FROM [" + sTable.Replace("]", "") + "]";
				sSQL += AddWhereStatement(sSymbol, dImportDate, dDate, nIndividual, false);
				sSQL += " ORDER BY Epoch ASC";

				// Rows come back in epoch order, so row i lines up with epoch i + 1 when the
				// stored epochs run 1, 2, 3 and so on.
				DataTable oDataTable = oConnection.GetDataTable(sSQL, sTable);

				if (oDataTable is null)
				{
					return;
				}

				// Row i is written to index i + 1, leaving slot 0 untouched, which matches the
				// 1-based epoch arrays built by PerformBatchTrain; both arrays must hold at least
				// Rows.Count + 1 elements.
				for (int i = 0; i <= oDataTable.Rows.Count - 1; i++)
				{
					afCertainty[i + 1] = Conversions.ToSingle(oDataTable.Rows[i]["Certainty"]);
					// The validation column is read only when mbValidation is set, so
					// afCertaintyValidation may be null otherwise.
					if (mbValidation)
						afCertaintyValidation[i + 1] = Conversions.ToSingle(oDataTable.Rows[i]["ValidationCertainty"]);
				}

				oDataTable.Dispose();
				oDataTable = null;

				oConnection.Close();
				oConnection.Dispose();
			}
			catch (Exception exc) when (SetProjectErrorFilter(exc) && modOTError.FilterNativeException(IntPtr.Zero, ref nativeStackInfo))
			{
				modOTError.LogError(exc, Information.Err().Number, Information.Err().Description, exc.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + nativeStackInfo, false);
				ProjectData.ClearProjectError();
			}
		}

		// ASSIGN TO AN ARRAY THE NUMBER OF BINS PER INPUT
		public void SetBinArray(int[] anInputTypes)
		{
			string nativeStackInfo = string.Empty;
			try
			{
				// One bin count per input, indexed 0 to mnNumInputs - 1; anInputTypes must have at
				// least that many entries.
				manBins = new short[mnNumInputs - 1 + 1];
				int i;
				for (i = 0; i <= mnNumInputs - 1; i++)
				{
					// Input type codes start at 1: type 1 gets 2 bins, type 2 gets 3 bins, and any
					// other code gets the general mnNumBins.
					switch (anInputTypes[i] - 1)
					{
					case 0: // BOOLEAN
						{
							manBins[i] = 2;
							mnGridPoints = (short)Math.Max(mnGridPoints, 2);
							break;
						}

					case 1: // MEDIAN POINT
						{
							manBins[i] = 3;
							mnGridPoints = (short)Math.Max(mnGridPoints, 3);
							break;
						}

					default:
						{
							manBins[i] = mnNumBins;
							// Example: with mnNumBins = 10 and types {1, 3}, manBins becomes {2,
							// 10}, mnGridPoints rises to at least 9 and mnMaxBins to at least 10.
							mnGridPoints = (short)Math.Max(mnGridPoints, mnNumBins - 1);
							break;
						}
					}
					// Neither mnMaxBins nor mnGridPoints is reset here, so across repeated calls
					// they can only grow.
					mnMaxBins = Math.Max(mnMaxBins, manBins[i]);
				}
			}
			catch (Exception exc) when (SetProjectErrorFilter(exc) && modOTError.FilterNativeException(IntPtr.Zero, ref nativeStackInfo))
			{
				modOTError.LogError(exc, Information.Err().Number, Information.Err().Description, exc.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + nativeStackInfo, false);
				ProjectData.ClearProjectError();
			}
		}

		/// <summary>
		/// Sets fixed defaults and then derives layer sizes through SetAutomaticSettings, so
		/// mnNumInputs must already hold the input count.
		/// </summary>
		public void InitializeSettings()
		{
			string nativeStackInfo = string.Empty;
			try
			{
				// SET AUTOMATIC
				mbAutomatic = true;

				// GLOBAL
				mbGlobal = false;

				// DYNAMIC
				mbDynamic = false;
				mnDynamicStep = enuDynamicStepType.enuQuarterly;

				// RESCALING METHOD
				mnRescaleMethod = enuRescaleMethod.enuLinear;

				// FOR BACK TEST PURPOSES
				mnTrainFor = enuTrainFor.enuBoth;
				// SOLVING
				mbBackTest = true;
				// The last date is the calendar day at the time of the call, not a value taken
				// from the data.
				mdLastDate = DateAndTime.Today;
				// BARS
				mnBarsPriorTo = 1000;

				SetAutomaticSettings();
			}
			catch (Exception exc) when (SetProjectErrorFilter(exc) && modOTError.FilterNativeException(IntPtr.Zero, ref nativeStackInfo))
			{
				modOTError.LogError(exc, Information.Err().Number, Information.Err().Description, exc.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + nativeStackInfo, false);
				ProjectData.ClearProjectError();
			}
		}
		/// <summary>
		/// Derives layer sizes and sample limits from mnNumInputs and sets fixed training rates; it
		/// overwrites any hidden-layer settings made earlier.
		/// </summary>
		public void SetAutomaticSettings()
		{
			string nativeStackInfo = string.Empty;
			try
			{
				// SET HIDDEN NEURONS TO 1.5 TIMES THE NUMBER OF INPUT NEURONS, AND THERE 
				// IS NO SECOND HIDDEN LAYER
				mnNumHiddenNeurons =(short) Math.Round(1.5 * (double)mnNumInputs);
				mnNumHiddenNeuronsTwo = 0;
				mbExtraLayer = false;

				// SET MAX SAMPLES TO 5 TIMES THE NUMBER OF WEIGHTS (BE SURE TO IGNORE BIAS 
				// WEIGHTS FROM INPUT NODES
				mnMaxSamples = 5 *(int) (mnNumHiddenNeurons * (mnNumInputs + 1));
				// MINIMUM NUMBER OF SAMPLES TO USE, IF ONLY USING ONLINE TRAINING
				if (mnMaxSamples < 500)
					mnMaxSamples = 500;

				// By this point mnMaxSamples is at least 500, e.g. 20 inputs give 30 hidden
				// neurons and 5 * 30 * 21 = 3150 samples, while 4 inputs give 150, which is raised
				// to 500.
				mfLearningRate = 0.05f;
				mbAdaptive = true;
				mfMomentum = 0.75f;
				mfMaxError = 5.0f;

				mfOutlierStDev = 5.0f;
			}
			catch (Exception exc) when (SetProjectErrorFilter(exc) && modOTError.FilterNativeException(IntPtr.Zero, ref nativeStackInfo))
			{
				modOTError.LogError(exc, Information.Err().Number, Information.Err().Description, exc.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + nativeStackInfo, false);
				ProjectData.ClearProjectError();
			}
		}

		public void InitializeNetwork()
		{
			string nativeStackInfo = string.Empty;
			try
			{
				// INITIALIZE THE NETWORK WEIGHTS AND INFO BASED ON USER/AUTO PARAMETERS
				mafWih =(double[,]) Array.CreateInstance(typeof(double), new int[] {mnNumInputs + 1, mnNumHiddenNeurons - 1 + 1});
				mafWih_1 = (double[,])Array.CreateInstance(typeof(double), new int[] { mnNumInputs + 1, mnNumHiddenNeurons - 1 + 1 });
				mafWih_2 = (double[,])Array.CreateInstance(typeof(double), new int[] { mnNumInputs + 1, mnNumHiddenNeurons - 1 + 1 });
				mafNet = new double[mnNumHiddenNeurons - 1 + 1];

				// Seeds the generator from the system timer, so each call starts from different
				// weights.
				Microsoft.VisualBasic.VBMath.Randomize();

				int i;
				int c;
				int j;
				// Rnd returns values in [0, 1), so every starting weight falls in [-1, 1), bias
				// row included; mafWih_1 and mafWih_2 stay all zero.
				for (i = 0; i <= mnNumInputs; i++)
				{
					for (j = 0; j <= mnNumHiddenNeurons - 1; j++)
						mafWih[i, j] = Microsoft.VisualBasic.VBMath.Rnd()* 2 - 1;
				}

				if (mbExtraLayer)
				{
					// The hidden-to-hidden matrix likewise has an extra row at index
					// mnNumHiddenNeurons for the bias of the second layer.
					mafWhh =(double[,]) Array.CreateInstance(typeof(double), new int[] {mnNumHiddenNeurons + 1, mnNumHiddenNeuronsTwo - 1 + 1});
					mafWho = new double[mnNumHiddenNeuronsTwo + 1];
					mafNet2 = new double[mnNumHiddenNeuronsTwo - 1 + 1];
					for (c = 0; c <= mnNumHiddenNeurons; c++)
					{
						for (j = 0; j <= mnNumHiddenNeuronsTwo - 1; j++)
							mafWhh[c, j] = Microsoft.VisualBasic.VBMath.Rnd()* 2 - 1;
					}
					for (j = 0; j <= mnNumHiddenNeuronsTwo; j++)
						mafWho[j] = Microsoft.VisualBasic.VBMath.Rnd()* 2 - 1;
				}
				else
				{
					// The output weight vector has one slot per hidden neuron plus a last slot at
					// index mnNumHiddenNeurons, which OnlineTrain treats as the output bias.
					mafWho = (double[])Array.CreateInstance(typeof(double), new int[] { mnNumHiddenNeurons + 1 });
					for (j = 0; j <= mnNumHiddenNeurons; j++)
						mafWho[j] = Microsoft.VisualBasic.VBMath.Rnd()* 2 - 1;
				}
			}
			catch (Exception exc) when (SetProjectErrorFilter(exc) && modOTError.FilterNativeException(IntPtr.Zero, ref nativeStackInfo))
			{
				modOTError.LogError(exc, Information.Err().Number, Information.Err().Description, exc.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + nativeStackInfo, false);
				ProjectData.ClearProjectError();
			}
		}

		public bool CheckConvergence()
		{
			bool functionReturnValue = default;
			string nativeStackInfo = string.Empty;
			try
			{
				int i;
				int j;
				// Returns false before the network is initialized, so training loops that test
				// this stop rather than index null arrays.
				if (mafWih is null | mafWho is null)
				{
					functionReturnValue = false;
					return functionReturnValue;
				}

				for (i = 0; i <= mnNumInputs; i++)
				{
					for (j = 0; j <= mnNumHiddenNeurons - 1; j++)
					{
						// A weight counts as diverged when its string form equals "NaN"; infinite
						// values do not match, so they pass this check.
						if (Operators.CompareString(Conversions.ToString(mafWih[i, j]), "NaN", false) == 0)
						{
							functionReturnValue = false;
							return functionReturnValue;
						}
					}
				}
				// Only the arrays of the active layout are checked: with mbExtraLayer, the
				// hidden-to-hidden matrix and the output weights up to mnNumHiddenNeuronsTwo;
				// without it, the output weights up to mnNumHiddenNeurons.
				if (mbExtraLayer)
				{
					for (i = 0; i <= mnNumHiddenNeurons; i++)
					{
						for (j = 0; j <= mnNumHiddenNeuronsTwo - 1; j++)
						{
							if (Operators.CompareString(Conversions.ToString(mafWhh[i, j]), "NaN", false) == 0)
							{
								functionReturnValue = false;
								return functionReturnValue;
							}
						}
					}
					for (i = 0; i <= mnNumHiddenNeuronsTwo; i++)
					{
						if (Operators.CompareString(Conversions.ToString(mafWho[i]), "NaN", false) == 0)
						{
							functionReturnValue = false;
							return functionReturnValue;
						}
					}
				}
				else
				{
					for (i = 0; i <= mnNumHiddenNeurons; i++)
					{
						if (Operators.CompareString(Conversions.ToString(mafWho[i]), "NaN", false) == 0)
						{
							functionReturnValue = false;
							return functionReturnValue;
						}
					}
				}
				functionReturnValue = true;
			}
			catch (Exception exc) when (SetProjectErrorFilter(exc) && modOTError.FilterNativeException(IntPtr.Zero, ref nativeStackInfo))
			{
				modOTError.LogError(exc, Information.Err().Number, Information.Err().Description, exc.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + nativeStackInfo, false);
				ProjectData.ClearProjectError();
			}
			return functionReturnValue;
		}

		/// <summary>
		/// Returns true only when training stopped because mbQuit was set; mbQuit is not cleared
		/// here, so once set, a later call stops after its first sample.
		/// </summary>
		public bool PerformOnlineTrain(float[,] afDataSet, float[] afTarget)
		{
			bool functionReturnValue = default;
			string nativeStackInfo = string.Empty;
			try
			{
				// One reusable buffer receives each row of afDataSet in turn.
				float[] afINputs = new float[mnNumInputs - 1 + 1];

				// PAUSE EVENT LOGIC FROM THE MAIN PROCESS WHILE RUNNING HERE
				VTBase80.modMain.goProcess.PauseQueue(true);

				// TRAIN EACH SET ONE ITERATION AT A TIME SO IT CAN FEED BACK TO PREVIOUS
				// ACCURACY
				for (int i = 0; i <= afTarget.Length - 1; i++)
				{
					for (int j = 0; j <= mnNumInputs - 1; j++)
						afINputs[j] = afDataSet[i, j];
					float fTarget = afTarget[i];

					// THIS LOOP IS TO MAKE ONLINE ERROR CORRECTION
					int c = 1;
					// Each sample is trained ONLINE_TRAINING_ITERS times, e.g. with 3: c goes 1,
					// 2, 3 with a pass each, then becomes 4 and the loop ends; a value below 1
					// still gives one pass.
					while (true)
					{
						// Weights are checked before every pass, so a NaN produced by one pass
						// stops the next one.
						if (CheckConvergence())
						{
							OnlineTrain( afINputs,  fTarget);
							var oEvent = OTRunEvent;
							if (oEvent != null)
								oEvent(i);
						}
						else
						{
							// PROBLEM, WEIGHTS DIVERGED TO NAN
							mbQuit = true;
							break;
						}
						c++;

						if (c >  ONLINE_TRAINING_ITERS)
							break;
					}

					// DIM OUT
					if (mbQuit)
					{
						// The flag is checked after the whole pass loop for the sample, so
						// remaining samples are skipped.
						functionReturnValue = true;
						break;
					}

					// TRANSFER EVENTS
					VTBase80.modMain.goProcess.DoEvents(true);
				}
			}
			catch (Exception exc) when (SetProjectErrorFilter(exc) && modOTError.FilterNativeException(IntPtr.Zero, ref nativeStackInfo))
			{
				modOTError.LogError(exc, Information.Err().Number, Information.Err().Description, exc.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + nativeStackInfo, false);
				ProjectData.ClearProjectError();
			}
			return functionReturnValue;
		}

		/// <summary>
		/// Runs one backpropagation step for one sample: it computes deltas from the output error,
		/// then updates output, hidden and input weights in place. Deltas are computed before any
		/// weight changes, so they use the weights as they stood before this step.
		/// </summary>
		public void OnlineTrain(float[] afInputs, float fTarget)
		{
			string nativeStackInfo = string.Empty;
			try
			{

				// Fresh zeroed deltas each call; the two-layer path relies on this zero start
				// because it sums into them.
				double[] mafError = new double[(mnNumHiddenNeurons - 1) + 1];
				double fError;
				int i, j;
				double[] mafError2;

				if (mbExtraLayer)
				{
					mafError2 = new double[(mnNumHiddenNeuronsTwo - 1) + 1];

					// CALCULATE ERROR
					// mafError(c) = WEIGHT DELTAS
					fError = fTarget - RunNetwork(afInputs);

					// BACK PROPAGATION			
					for (j = 0; j <= mnNumHiddenNeuronsTwo - 1; j++)
					{
						// Only tanh and sigmoid are handled; for any other transfer function the
						// hidden deltas stay 0, so only the output weights and output bias move.
						switch (mnTransferFunction)
						{
							case enuTransferFunction.enuTanh:
							{
								// pdiff = (1-output^2)
								mafError2[j] = (float)((1 - Math.Pow(mafNet2[j], 2)) * (mafWho[j] * fError));
								break;
							}

							case enuTransferFunction.enuSigmoid:
							{
								// o(1-o)
								mafError2[j] = mafNet2[j] * (1 - mafNet2[j]) * (mafWho[j] * fError);
								break;
							}
						}
					}

					// PROPAGATE FEEDBACK TO FIRST HIDDEN LAYER 
					for (i = 0; i <= mnNumHiddenNeurons - 1; i++)
					{
						// Each first-layer delta sums contributions from every second-layer neuron
						// through the old hidden-to-hidden weights.
						for (j = 0; j <= mnNumHiddenNeuronsTwo - 1; j++)
						{
							switch (mnTransferFunction)
							{
								case enuTransferFunction.enuTanh:
								{
									// pdiff = (1-output^2)
									mafError[i] = (float)(mafError[i] + (1 - Math.Pow(mafNet[i], 2)) * (mafWhh[i, j] * mafError2[j]));
									break;
								}

								case enuTransferFunction.enuSigmoid:
								{
									// o(1-o)
									mafError[i] += mafNet[i] * (1 - mafNet[i]) * (mafWhh[i, j] * mafError2[j]);
									break;
								}
							}
						}
					}

					// ADAPT WEIGHTS TO SECOND HIDDEN LAYER
					// WEIGHTS FROM SECOND HIDDEN LAYER TO FIRST OUTPUT
					mafWho[mnNumHiddenNeuronsTwo] += mfLearningRate * fError;
					for (j = 0; j <= mnNumHiddenNeuronsTwo - 1; j++)
					{
						// NORMAL
						mafWho[j] += mfLearningRate * mafNet2[j] * fError;
						// MOVE ALONG BIAS TOO
						mafWhh[mnNumHiddenNeurons, j] += mfLearningRate * (double)1 * (mafError2[j] / (double)mnNumHiddenNeuronsTwo);
					}

					// WEIGHTS FROM FIRST HIDDEN LAYER TO SECOND HIDDEN LAYER
					for (i = 0; i <= mnNumHiddenNeurons - 1; i++)
					{
						for (j = 0; j <= mnNumHiddenNeuronsTwo - 1; j++)
						{
							// NORMAL
							mafWhh[i, j] += mfLearningRate * mafNet[i] * mafError2[j] / (double)mnNumHiddenNeuronsTwo;
						}

						// MOVE ALONG BIAS TOO
						mafWih[mnNumInputs, i] += mfLearningRate * (double)1 * (mafError[i] / (double)mnNumHiddenNeurons);
					}

					// FROM FIRST INPUT TO FIRST HIDDEN LAYER
					for (i = 0; i <= mnNumInputs - 1; i++)
					{
						for (j = 0; j <= mnNumHiddenNeurons - 1; j++)
						{
							// NORMAL
							mafWih[i, j] += mfLearningRate * afInputs[i] * (mafError[j] / (double)mnNumHiddenNeurons);
						}
					}
				}
				else
				{
					// CALCULATE ERROR
					// mafError(c) = WEIGHT DELTAS
					fError = fTarget - RunNetwork(afInputs);

					// BACK PROPAGATION			
					for (j = 0; j <= mnNumHiddenNeurons - 1; j++)
					{
						// Same derivative choice as the two-layer path; an unhandled transfer
						// function leaves these deltas at 0.
						switch (mnTransferFunction)
						{
							case enuTransferFunction.enuTanh:
							{
								// pdiff = (1-output^2)
								mafError[j] = (float)((1 - Math.Pow(mafNet[j], 2)) * (mafWho[j] * fError));
								break;
							}

							case enuTransferFunction.enuSigmoid:
							{
								// o(1-o)
								mafError[j] = mafNet[j] * (1 - mafNet[j]) * (mafWho[j] * fError);
								break;
							}
						}
					}

					// ADAPT WEIGHTS FROM HIDDEN LAYER TO FIRST OUTPUT
					mafWho[mnNumHiddenNeurons] += mfLearningRate * fError;
					// Example: learning rate 0.05, error 0.4, mafNet[j] = 0.5 and mafWho[j] = 0.8
					// under tanh give a delta of 0.75 * 0.8 * 0.4 = 0.24, output weight +0.01,
					// output bias +0.02, and, with 6 hidden neurons, input bias +0.05 * 0.24 / 6 =
					// 0.002.
					for (j = 0; j <= mnNumHiddenNeurons - 1; j++)
					{
						mafWho[j] += mfLearningRate * mafNet[j] * fError;
						// ADJUST OUR BIAS WEIGHT
						mafWih[mnNumInputs, j] += mfLearningRate * (double)1 * (mafError[j] / (double)mnNumHiddenNeurons);
					}

					// Input weights use the same delta divided by the hidden count, scaled by each
					// input value, so a zero input leaves its row unchanged.
					for (i = 0; i <= mnNumInputs - 1; i++)
					{
						for (j = 0; j <= mnNumHiddenNeurons - 1; j++)
							mafWih[i, j] += mfLearningRate * afInputs[i] * (mafError[j] / (double)mnNumHiddenNeurons);
					}
				}
			}
			catch (Exception exc) when (SetProjectErrorFilter(exc) && modOTError.FilterNativeException(IntPtr.Zero, ref nativeStackInfo))
			{
				modOTError.LogError(exc, Information.Err().Number, Information.Err().Description, exc.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + nativeStackInfo, false);
				ProjectData.ClearProjectError();
			}
		}

		/// <summary>
		/// Runs whole-set training epochs until the epoch limit, an early stop, mbQuit, or a NaN
		/// weight, and fills the certainty arrays per epoch. Returns true when it ended through
		/// mbQuit or NaN weights, and reports the epochs run through nLastEpoch.
		/// </summary>
		public bool PerformBatchTrain(float[,] afDataSet, float[] afTarget, float[,] afDataValidation, float[] afTargetValidation, float[,] afDataGeneralization, float[] afTargetGeneralization, ref float[] afCertainty, ref float[] afValidationCertainty, ref float[] afGeneralizationCertainty, ref int nLastEpoch, bool bCheckConvergence, bool bLong, string sUniqueID, string sSymbol, DateTime dEndDate, int nIndividual)
		{
			bool functionReturnValue = default;
			string nativeStackInfo = string.Empty;
			try
			{
				bool bDimOut = false, bExtremeVal;
				bool[] bUX = null;
				bool bAbort;
				int nEpoch = 0;
				float fMaxValidation = float.NegativeInfinity;

				// INIT CERTAINTY ARRAYS
				afCertainty = new float[mnNumEpochs + 1];
				// Certainty arrays are replaced with ones of length mnNumEpochs + 1; index 0 is
				// unused because epochs count from 1, as GetInfo expects.
				if (mbValidation)
					afValidationCertainty = new float[mnNumEpochs + 1];
				if (mbGeneralization)
					afGeneralizationCertainty = new float[mnNumEpochs + 1];


				// SET LEARNING RATES
				InitializeAdaptiveLearningRates();

				// FORCE EXTREMES OF TARGET DATASETS
				CalculateExtremeTargets( ref afTarget,  ref afTargetValidation,  ref afTargetGeneralization, ref bUX);

				// START TRAINING
				do
				{
					// The do-while runs at least one epoch even if mbQuit is already set.
					nEpoch += 1;

					//  TRAIN ON EACH SAMPLE
					BatchTrain( afDataSet,  afTarget,  bUX);


					// GET CERTAINTIES
					afCertainty[nEpoch] = (float)Math.Round(CalculateCertainty(afDataSet, afTarget), mnPrecision);

					// Only the training certainty is rounded to mnPrecision digits, which is what
					// lets the equality test below stop the training.
					if (mbValidation)
						afValidationCertainty[nEpoch] = (float)CalculateCertainty(afDataValidation, afTargetValidation);
					

					if (mbGeneralization)
						afGeneralizationCertainty[nEpoch] = (float)CalculateCertainty(afDataGeneralization, afTargetGeneralization);
					

					// PASS STATUS TEXT
					var oEvent = BTRunEvent;
					if (oEvent != null)
					{
						oEvent(nEpoch, afCertainty);
					}

					// DIM OUT EARLY
					if (mbValidation)
					{
						// AFTER BEGINNING, CHECK IF HIT A VALIDATION TROUGH
						if (nEpoch > 50)
						{
							// After 50 epochs, stops when validation certainty is below its value
							// ONLINE_TRAINING_ITERS epochs earlier.
							bDimOut = afValidationCertainty[nEpoch] < afValidationCertainty[nEpoch - ONLINE_TRAINING_ITERS];
						}
						if (fMaxValidation < afValidationCertainty[nEpoch])
						{
							// NEW PEAK
							fMaxValidation = afValidationCertainty[nEpoch];
							bExtremeVal = true;
						}
						else
						{
							bExtremeVal = false;
						}
					}
					// OTHERWISE CHECK FOR 3 GOOD ITERS OF REALLY GOOD ERROR
					else
					{
						if (nEpoch > 2)
						{
							// Example: with mnPrecision 2, certainties 0.8312, 0.8309 and 0.8314
							// all round to 0.83, so three equal epochs stop the training.
							bDimOut = afCertainty[nEpoch] == afCertainty[nEpoch - 1] & afCertainty[nEpoch - 1] == afCertainty[nEpoch - 2];
						}

						bExtremeVal = nEpoch % ONLINE_TRAINING_ITERS == 0;
					}
					// bAbort is the condition to keep looping; early stopping counts only when
					// bCheckConvergence is set, and the non-short-circuit & means CheckConvergence
					// runs every epoch.
					if (bCheckConvergence)
						bAbort = nEpoch < mnNumEpochs & !bDimOut & !mbQuit & CheckConvergence();
					else
						bAbort = nEpoch < mnNumEpochs & !mbQuit & CheckConvergence();

					// TRANSFER EVENTS
					VTBase80.modMain.goProcess.DoEvents(true);
				}
				while (bAbort);

				// STORE FOR GRAPH
				nLastEpoch = nEpoch;

				// Checked again after the loop, so reaching the epoch limit with NaN weights still
				// reports true.
				if (mbQuit | !CheckConvergence())
				{
					functionReturnValue = true;
				}
			}
			catch (Exception exc) when (SetProjectErrorFilter(exc) && modOTError.FilterNativeException(IntPtr.Zero, ref nativeStackInfo))
			{
				modOTError.LogError(exc, Information.Err().Number, Information.Err().Description, exc.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + nativeStackInfo, false);
				ProjectData.ClearProjectError();
			}

			return functionReturnValue;
		}
	}
}
