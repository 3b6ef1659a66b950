using System;
using System.Globalization;
using System.Runtime.Serialization;
using System.Security.Permissions;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using VTBase80;

namespace VTNeuralNetworkSolver80
{
	/// <summary>
	/// The network's state and the helpers that CNeuralNetwork80.cs calls: a feed-forward network
	/// with one or two hidden layers (tanh or sigmoid) and one linear output neuron. The weight
	/// arrays keep the bias weight in their last row (input or hidden index = layer size).
	/// </summary>
	[Serializable]
	public partial class CNeuralNetwork
	{
		public enum enuTransferFunction
		{
			enuTanh,
			enuSigmoid
		}

		public enum enuDynamicStepType
		{
			enuQuarterly
		}

		public enum enuRescaleMethod
		{
			enuLinear
		}

		public enum enuTrainFor
		{
			enuBoth
		}

		/// <summary>What the network is trained to predict (the voting engine's scoring probe shows it).</summary>
		public enum enuTargetType
		{
			ProfitPerTrade,
			APR,
			Direction,
			SignalToNoiseRatio,
			Excursion,
			WildersRisk,
			Range,
			NetRange,
			RangeSignChanges,
			DirectionChanges,
			HurstExponent,
			CustomFormula
		}

		// Stored training history: one row per epoch in <UniqueID>_Info-L / _Info-S.
		public const string LONG_INFO_TABLE = "_Info-L";
		public const string SHORT_INFO_TABLE = "_Info-S";
		// Times each sample is trained in a row by PerformOnlineTrain; also the look-back (in
		// epochs) of the validation trough test in PerformBatchTrain, so it must stay below 50.
		private const int ONLINE_TRAINING_ITERS = 10;

		public delegate void OTRunEventEventHandler(int nSample);
		/// <summary>Raised after each online training step with the sample's index.</summary>
		public event OTRunEventEventHandler OTRunEvent;

		public delegate void BTRunEventEventHandler(int nEpoch, float[] afCertainty);
		/// <summary>Raised after each batch epoch with the epoch number and the certainties so far.</summary>
		public event BTRunEventEventHandler BTRunEvent;

		// NETWORK
		private short mnNumInputs;
		private short mnNumHiddenNeurons;
		private short mnNumHiddenNeuronsTwo;
		private bool mbExtraLayer;
		private enuTransferFunction mnTransferFunction;
		private double[,] mafWih;
		private double[,] mafWih_1;
		private double[,] mafWih_2;
		private double[,] mafWhh;
		private double[] mafWho;
		private double[] mafNet;
		private double[] mafNet2;

		// TRAINING
		private float mfLearningRate;
		private bool mbAdaptive;
		private float mfMomentum;
		private float mfMaxError;
		private float mfOutlierStDev;
		private int mnNumEpochs;
		private int mnMaxSamples;
		private int mnPrecision;
		private bool mbValidation;
		private bool mbGeneralization;
		private bool mbQuit;
		// Mean squared error of the last epoch, for the adaptive learning rate.
		private double mfLastEpochError;

		// INPUT BINS
		private short[] manBins;
		private short mnNumBins;
		private short mnMaxBins;
		private int mnGridPoints;

		// SETTINGS
		private bool mbAutomatic;
		private bool mbGlobal;
		private bool mbDynamic;
		private enuDynamicStepType mnDynamicStep;
		private enuRescaleMethod mnRescaleMethod;
		private enuTrainFor mnTrainFor;
		private bool mbBackTest;
		private DateTime mdLastDate;
		private int mnBarsPriorTo;

		public CNeuralNetwork()
		{
		}

		/// <summary>
		/// Reads back what GetObjectData stored: the settings and the trained weights.
		/// </summary>
		protected CNeuralNetwork(SerializationInfo oData, StreamingContext oContext)
		{
			mnNumInputs = oData.GetInt16("mnNumInputs");
			mnNumHiddenNeurons = oData.GetInt16("mnNumHiddenNeurons");
			mnNumHiddenNeuronsTwo = oData.GetInt16("mnNumHiddenNeuronsTwo");
			mbExtraLayer = oData.GetBoolean("mbExtraLayer");
			mnTransferFunction = (enuTransferFunction)oData.GetValue("mnTransferFunction", typeof(enuTransferFunction));
			mafWih = (double[,])oData.GetValue("mafWih", typeof(double[,]));
			mafWhh = (double[,])oData.GetValue("mafWhh", typeof(double[,]));
			mafWho = (double[])oData.GetValue("mafWho", typeof(double[]));
			mfLearningRate = oData.GetSingle("mfLearningRate");
			mbAdaptive = oData.GetBoolean("mbAdaptive");
			mfMomentum = oData.GetSingle("mfMomentum");
			mfMaxError = oData.GetSingle("mfMaxError");
			mfOutlierStDev = oData.GetSingle("mfOutlierStDev");
			mnNumEpochs = oData.GetInt32("mnNumEpochs");
			mnMaxSamples = oData.GetInt32("mnMaxSamples");
			mnPrecision = oData.GetInt32("mnPrecision");
			mbValidation = oData.GetBoolean("mbValidation");
			mbGeneralization = oData.GetBoolean("mbGeneralization");
			mnNumBins = oData.GetInt16("mnNumBins");
			mbAutomatic = oData.GetBoolean("mbAutomatic");
			mbGlobal = oData.GetBoolean("mbGlobal");
			mbDynamic = oData.GetBoolean("mbDynamic");
			mnDynamicStep = (enuDynamicStepType)oData.GetValue("mnDynamicStep", typeof(enuDynamicStepType));
			mnRescaleMethod = (enuRescaleMethod)oData.GetValue("mnRescaleMethod", typeof(enuRescaleMethod));
			mnTrainFor = (enuTrainFor)oData.GetValue("mnTrainFor", typeof(enuTrainFor));
			mbBackTest = oData.GetBoolean("mbBackTest");
			mdLastDate = oData.GetDateTime("mdLastDate");
			mnBarsPriorTo = oData.GetInt32("mnBarsPriorTo");

			// The working arrays follow from the layer sizes.
			if (mafWih != null)
			{
				mafNet = new double[mnNumHiddenNeurons];
				mafWih_1 = new double[mnNumInputs + 1, mnNumHiddenNeurons];
				mafWih_2 = new double[mnNumInputs + 1, mnNumHiddenNeurons];
			}
			if (mbExtraLayer)
				mafNet2 = new double[mnNumHiddenNeuronsTwo];
		}

		[SecurityPermission(SecurityAction.Demand, SerializationFormatter = true)]
		public void GetObjectData(SerializationInfo oData, StreamingContext oContext)
		{
			oData.AddValue("mnNumInputs", mnNumInputs);
			oData.AddValue("mnNumHiddenNeurons", mnNumHiddenNeurons);
			oData.AddValue("mnNumHiddenNeuronsTwo", mnNumHiddenNeuronsTwo);
			oData.AddValue("mbExtraLayer", mbExtraLayer);
			oData.AddValue("mnTransferFunction", mnTransferFunction, typeof(enuTransferFunction));
			oData.AddValue("mafWih", mafWih, typeof(double[,]));
			oData.AddValue("mafWhh", mafWhh, typeof(double[,]));
			oData.AddValue("mafWho", mafWho, typeof(double[]));
			oData.AddValue("mfLearningRate", mfLearningRate);
			oData.AddValue("mbAdaptive", mbAdaptive);
			oData.AddValue("mfMomentum", mfMomentum);
			oData.AddValue("mfMaxError", mfMaxError);
			oData.AddValue("mfOutlierStDev", mfOutlierStDev);
			oData.AddValue("mnNumEpochs", mnNumEpochs);
			oData.AddValue("mnMaxSamples", mnMaxSamples);
			oData.AddValue("mnPrecision", mnPrecision);
			oData.AddValue("mbValidation", mbValidation);
			oData.AddValue("mbGeneralization", mbGeneralization);
			oData.AddValue("mnNumBins", mnNumBins);
			oData.AddValue("mbAutomatic", mbAutomatic);
			oData.AddValue("mbGlobal", mbGlobal);
			oData.AddValue("mbDynamic", mbDynamic);
			oData.AddValue("mnDynamicStep", mnDynamicStep, typeof(enuDynamicStepType));
			oData.AddValue("mnRescaleMethod", mnRescaleMethod, typeof(enuRescaleMethod));
			oData.AddValue("mnTrainFor", mnTrainFor, typeof(enuTrainFor));
			oData.AddValue("mbBackTest", mbBackTest);
			oData.AddValue("mdLastDate", mdLastDate);
			oData.AddValue("mnBarsPriorTo", mnBarsPriorTo);
		}

		/// <summary>Number of input neurons; set before InitializeSettings and InitializeNetwork.</summary>
		public short NumInputs
		{
			get { return mnNumInputs; }
			set { mnNumInputs = value; }
		}

		/// <summary>Most epochs PerformBatchTrain runs (at least 1).</summary>
		public int NumEpochs
		{
			get { return mnNumEpochs; }
			set { mnNumEpochs = value; }
		}

		private double Transfer(double fSum)
		{
			if (mnTransferFunction == enuTransferFunction.enuSigmoid)
				return 1.0 / (1.0 + Math.Exp(-fSum));
			return Math.Tanh(fSum);
		}

		/// <summary>
		/// Runs the inputs forward through the network and returns the output neuron's value, the
		/// network's prediction. The hidden outputs stay in mafNet/mafNet2 for OnlineTrain.
		/// </summary>
		public float RunNetwork(float[] afInputs)
		{
			float fOutput = default;
			string nativeStackInfo = string.Empty;
			try
			{
				int i, j;
				double fSum;

				// INPUT TO FIRST HIDDEN LAYER (THE LAST ROW OF mafWih IS THE BIAS)
				for (j = 0; j <= mnNumHiddenNeurons - 1; j++)
				{
					fSum = mafWih[mnNumInputs, j];
					for (i = 0; i <= mnNumInputs - 1; i++)
						fSum += mafWih[i, j] * afInputs[i];
					mafNet[j] = Transfer(fSum);
				}

				if (mbExtraLayer)
				{
					// FIRST HIDDEN LAYER TO SECOND HIDDEN LAYER
					for (j = 0; j <= mnNumHiddenNeuronsTwo - 1; j++)
					{
						fSum = mafWhh[mnNumHiddenNeurons, j];
						for (i = 0; i <= mnNumHiddenNeurons - 1; i++)
							fSum += mafWhh[i, j] * mafNet[i];
						mafNet2[j] = Transfer(fSum);
					}

					// SECOND HIDDEN LAYER TO THE (LINEAR) OUTPUT
					fSum = mafWho[mnNumHiddenNeuronsTwo];
					for (j = 0; j <= mnNumHiddenNeuronsTwo - 1; j++)
						fSum += mafWho[j] * mafNet2[j];
				}
				else
				{
					fSum = mafWho[mnNumHiddenNeurons];
					for (j = 0; j <= mnNumHiddenNeurons - 1; j++)
						fSum += mafWho[j] * mafNet[j];
				}

				fOutput = (float)fSum;
			}
			catch (Exception exc) when (SetProjectErrorFilter(exc) && modOTError.FilterNativeException(IntPtr.Zero, ref nativeStackInfo))
			{
				modOTError.LogError(exc, Information.Err().Number, Information.Err().Description, exc.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + nativeStackInfo, false);
				ProjectData.ClearProjectError();
			}
			return fOutput;
		}

		/// <summary>
		/// WHERE (or AND, when bAnd) clause over the stored history: the symbol (left out for a
		/// global network), the dates from dStartDate to dEndDate, and the individual.
		/// </summary>
		private string AddWhereStatement(string sSymbol, DateTime dStartDate, DateTime dEndDate, int nIndividual, bool bAnd)
		{
			string sWhere = bAnd ? " AND " : " WHERE ";
			if (!mbGlobal)
				sWhere += "[Symbol] = '" + sSymbol.Replace("'", "''") + "' AND ";
			sWhere += "[Date] >= #" + dStartDate.ToString("MM/dd/yyyy HH:mm:ss", CultureInfo.InvariantCulture) + "#";
			sWhere += " AND [Date] <= #" + dEndDate.ToString("MM/dd/yyyy HH:mm:ss", CultureInfo.InvariantCulture) + "#";
			sWhere += " AND [Individual] = " + nIndividual.ToString(CultureInfo.InvariantCulture);
			return sWhere;
		}

		/// <summary>
		/// Starts a batch run's adaptive learning rate: the first epoch has no error to compare
		/// with, so it can only lower the rate once the second epoch is worse.
		/// </summary>
		private void InitializeAdaptiveLearningRates()
		{
			mfLastEpochError = double.MaxValue;
			mbQuit = false;
		}

		/// <summary>
		/// The band of mfOutlierStDev standard deviations around the training targets' mean: bUX
		/// marks the training samples inside it (only these are trained on), and the validation
		/// and generalization targets are forced into it.
		/// </summary>
		private void CalculateExtremeTargets(ref float[] afTarget, ref float[] afTargetValidation, ref float[] afTargetGeneralization, ref bool[] bUX)
		{
			int i;
			int nCount = afTarget.Length;
			double fSum = 0, fSumSq = 0;

			for (i = 0; i <= nCount - 1; i++)
			{
				fSum += afTarget[i];
				fSumSq += (double)afTarget[i] * afTarget[i];
			}
			double fMean = nCount > 0 ? fSum / nCount : 0;
			double fStDev = nCount > 0 ? Math.Sqrt(Math.Max(fSumSq / nCount - fMean * fMean, 0)) : 0;
			float fLow = (float)(fMean - mfOutlierStDev * fStDev);
			float fHigh = (float)(fMean + mfOutlierStDev * fStDev);

			bUX = new bool[nCount];
			for (i = 0; i <= nCount - 1; i++)
				bUX[i] = afTarget[i] >= fLow && afTarget[i] <= fHigh;

			if (mbValidation && afTargetValidation != null)
			{
				for (i = 0; i <= afTargetValidation.Length - 1; i++)
					afTargetValidation[i] = Math.Min(Math.Max(afTargetValidation[i], fLow), fHigh);
			}
			if (mbGeneralization && afTargetGeneralization != null)
			{
				for (i = 0; i <= afTargetGeneralization.Length - 1; i++)
					afTargetGeneralization[i] = Math.Min(Math.Max(afTargetGeneralization[i], fLow), fHigh);
			}
		}

		/// <summary>
		/// One epoch: every sample marked in bUX is back-propagated once (OnlineTrain). With
		/// mbAdaptive the learning rate then grows by 5 % after an epoch that lowered the mean
		/// squared error and is halved after one that raised it.
		/// </summary>
		private void BatchTrain(float[,] afDataSet, float[] afTarget, bool[] bUX)
		{
			float[] afInputs = new float[mnNumInputs];
			int i, j;

			for (i = 0; i <= afTarget.Length - 1; i++)
			{
				if (!bUX[i])
					continue;
				for (j = 0; j <= mnNumInputs - 1; j++)
					afInputs[j] = afDataSet[i, j];
				OnlineTrain(afInputs, afTarget[i]);
			}

			if (!CheckConvergence())
			{
				// PROBLEM, WEIGHTS DIVERGED TO NAN
				mbQuit = true;
				return;
			}

			if (mbAdaptive)
			{
				double fError, fSumSq = 0;
				int nUsed = 0;
				for (i = 0; i <= afTarget.Length - 1; i++)
				{
					if (!bUX[i])
						continue;
					for (j = 0; j <= mnNumInputs - 1; j++)
						afInputs[j] = afDataSet[i, j];
					fError = afTarget[i] - RunNetwork(afInputs);
					fSumSq += fError * fError;
					nUsed++;
				}
				double fEpochError = nUsed > 0 ? fSumSq / nUsed : 0;
				if (fEpochError < mfLastEpochError)
					mfLearningRate *= 1.05f;
				else
					mfLearningRate *= 0.5f;
				mfLastEpochError = fEpochError;
			}
		}

		/// <summary>
		/// Percentage of samples whose prediction lies on the same side of zero as the target
		/// (0 when there are none).
		/// </summary>
		private double CalculateCertainty(float[,] afData, float[] afTarget)
		{
			if (afData == null || afTarget == null || afTarget.Length == 0)
				return 0;

			float[] afInputs = new float[mnNumInputs];
			int nHits = 0;
			for (int i = 0; i <= afTarget.Length - 1; i++)
			{
				for (int j = 0; j <= mnNumInputs - 1; j++)
					afInputs[j] = afData[i, j];
				if ((RunNetwork(afInputs) > 0) == (afTarget[i] > 0))
					nHits++;
			}
			return 100.0 * nHits / afTarget.Length;
		}
	}
}
