using System;
using System.Runtime.InteropServices;
using VTBase80;

namespace VTPatterns80
{
    /// <summary>
    /// Saucers: closes over the saucer bars that follow a rounded curve, its turn in the middle
    /// third. Curving up is a saucer bottom (bullish), curving down a saucer top (bearish). The
    /// saucer is reported on the first bar that completes it.
    /// </summary>
    [ProgId("VTPatterns80.CPatternSaucer")]
    public class CPatternSaucer : CPatternBase
    {
        private static readonly string[] masCodes = { "B", "T" };

        public CPatternSaucer()
        {
            msName = "Saucers";
            msShortName = "Saucer";
            msUniqueID = "Saucer";
            //Parameter 0 = bars in the saucer
            //Parameter 1 = least depth (or height) of the curve, in percent of the first close
            //Parameter 2 = least fit of the curve to the closes (R squared, 0 to 1)
            masParamName = new string[] { "Saucer Bars", "Min Depth %", "Min Fit" };
            mafParamValue = new float[] { 30f, 5f, 0.8f };
        }

        public override bool ValidParameters(ref string sErrorDescription)
        {
            if (mafParamValue[0] < 6f || mafParamValue[1] <= 0f || mafParamValue[2] <= 0f || mafParamValue[2] > 1f)
            {
                sErrorDescription = "Saucer Bars must be at least 6, Min Depth % above 0 and Min Fit between 0 and 1.";
                return false;
            }
            return true;
        }

        public override string PatternDescriptionFromCode(string sCode)
        {
            switch (sCode)
            {
                case "B": return "Saucer Bottom";
                case "T": return "Saucer Top";
                default: return null;
            }
        }

        public override string[] GetAllPatternCodes()
        {
            return (string[])masCodes.Clone();
        }

        public override TypePatternResult[] FindPatterns(CNSDPBase oDP, CIndicatorLibBase oIndicatorLib, TypePatternResult[] atPrevResults, int nStartRec, int nEndRec)
        {
            string sNativeErrorInfo = string.Empty;
            TypePatternResult[] atResults = null;

            try
            {
                if (oDP == null || oDP.NumRec == 0)
                {
                    return null;
                }
                float[] afClose = oDP.ArrClose();
                int nBars = (int)mafParamValue[0];
                int nFirst = Math.Max(nStartRec, nBars);
                int nPrevShape = Shape(afClose, nFirst - 1);

                for (int nRec = nFirst; nRec <= nEndRec; nRec++)
                {
                    int nShape = Shape(afClose, nRec);
                    if (nShape != 0 && nShape != nPrevShape)
                    {
                        AppendPattern(ref atResults, oDP, PatternData(nRec - nBars + 1, nRec, nShape > 0 ? "B" : "T", nShape > 0 ? enuSignalSign.Bullish : enuSignalSign.Bearish), new float[0], true);
                    }
                    nPrevShape = nShape;
                }
            }
            catch (Exception ex) when (modOTError.FilterNativeException(IntPtr.Zero, ref sNativeErrorInfo))
            {
                PatternGlobals.LogFinderError(ex, sNativeErrorInfo);
            }
            return atResults ?? new TypePatternResult[0];
        }

        /// <summary>1 when the saucer bars ending at nRec form a bottom, -1 a top, 0 neither.</summary>
        private int Shape(float[] afClose, int nRec)
        {
            int nBars = (int)mafParamValue[0];
            int nStart = nRec - nBars + 1;
            float fA = 0f, fB = 0f, fC = 0f;

            if (FitParabola(afClose, nStart, nRec, ref fA, ref fB, ref fC) < mafParamValue[2] || fC == 0f)
            {
                return 0;
            }
            float fTurn = -fB / (2f * fC);
            if (fTurn < (nBars - 1) / 3f || fTurn > 2f * (nBars - 1) / 3f)
            {
                return 0;
            }
            float fDepth = PatternGlobals.PercentChange(afClose[nStart], fA + fB * fTurn + fC * fTurn * fTurn);
            if (fC > 0f && -fDepth >= mafParamValue[1])
            {
                return 1;
            }
            if (fC < 0f && fDepth >= mafParamValue[1])
            {
                return -1;
            }
            return 0;
        }
    }
}
