/*
 * The methods catch their own exceptions, log them through modOTError and return a fallback
 * (false, "", null) instead of throwing. GetCommodityInfo reads a commodity's trading months and
 * date rules from the symbols database. GetNecessaryContracts turns those into an ordered contract
 * chain for a date range. GetContractForDate and GetContractBySymbol then pick one contract from
 * that chain. Now adds to the local clock the offset that SetSystemTime last stored, and that
 * offset is held in a static field shared by every caller.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Threading;
using VTBase80;
using VTUtility80;

/// <summary>
/// Static helpers shared by the real-time feed: the server's clock, timer disposal, trace level
/// checks, logging passthroughs and futures contract chain building.
/// </summary>
public class RTUtils
{
    /// <summary>
    /// Milliseconds; it is the timeout given to the CNSLock objects created in Symbol and
    /// ContinuousContract.
    /// </summary>
    public const int LOCK_TIMEOUT = 10000; // 10 seconds

    [StructLayout(LayoutKind.Sequential)]
    private struct SystemTime
    {
        public ushort Year;
        public ushort Month;
        public ushort DayOfWeek;
        public ushort Day;
        public ushort Hour;
        public ushort Minute;
        public ushort Second;
        public ushort Millisecond;
    }

    [DllImport("kernel32.dll", EntryPoint = "GetSystemTime", SetLastError = true)]
    private static extern void Win32GetSystemTime(ref SystemTime st);

    /// <summary>
    /// Its level is read from the "DebugRealTime" switch in the application's diagnostics
    /// configuration and is Off when none is set.
    /// </summary>
    private static TraceSwitch gtsDebugRealTime = new TraceSwitch("DebugRealTime", "RealTime Tracing");

    // How far the server's clock is ahead of this machine's.
    private static System.TimeSpan gtsServerTimeOffset = System.TimeSpan.Zero;

    /// <summary>
    /// The feed keeps to the server's time. This machine's clock is never changed: the difference
    /// is kept, and Now gives the server's time from then on.
    /// </summary>
    public void SetSystemTime(System.DateTime dSystemTime)
    {
        try
        {
            // Both sides use local time. For example, a server time of 10:00:05 read when the
            // local clock says 10:00:00 stores +5 seconds, and Now then returns local time plus
            // five seconds.
            gtsServerTimeOffset = dSystemTime - System.DateTime.Now;
        }
        catch (System.Exception oException)
        {
            modOTError.LogError(oException, oException.GetHashCode(), oException.Message, oException.StackTrace, true);
        }
    }

    /// <summary>
    /// The server's time (this machine's clock and the difference SetSystemTime found).
    /// </summary>
    public static System.DateTime Now
    {
        get { return System.DateTime.Now + gtsServerTimeOffset; }
    }

    /// <summary>
    /// Timer.Dispose(WaitHandle) signals the event once queued callbacks have finished. The method
    /// waits up to timeout milliseconds and returns false on a timeout or an exception.
    /// </summary>
    public static bool DisposeTimer(string sName, System.Threading.Timer timer, int timeout)
    {
        try
        {
            System.Threading.AutoResetEvent oDisposed = new System.Threading.AutoResetEvent(false);
            timer.Dispose(oDisposed);
            if (!oDisposed.WaitOne(timeout, false))
            {
                TraceError("{0}: Dispose timer timeout.", sName);
                return false;
            }
            return true;
        }
        catch (System.Exception oException)
        {
            modOTError.LogError(oException, oException.GetHashCode(), oException.Message, oException.StackTrace, true);
            return false;
        }
    }

    public static string GetDalrizaIniFile()
    {
        try
        {
            CUtility oUtil = new CUtility();
            // The file sits in the common application data folder; on failure the method returns
            // "" instead of a path.
            return System.IO.Path.Combine(oUtil.GetDirectoryCommonApplicationData(), "DALRIZA.INI");
        }
        catch (System.Exception oException)
        {
            modOTError.LogError(oException, oException.GetHashCode(), oException.Message, oException.StackTrace, true);
            return "";
        }
    }

    public static bool TraceEnabled()
    {
        try
        {
            // True if any trace level at all is switched on.
            return gtsDebugRealTime.TraceError || gtsDebugRealTime.TraceWarning || gtsDebugRealTime.TraceInfo || gtsDebugRealTime.TraceVerbose;
        }
        catch (System.Exception oException)
        {
            modOTError.LogError(oException, oException.GetHashCode(), oException.Message, oException.StackTrace, true);
            return false;
        }
    }

    public static bool TraceVerboseEnabled()
    {
        try
        {
            return gtsDebugRealTime.TraceVerbose;
        }
        catch (System.Exception oException)
        {
            modOTError.LogError(oException, oException.GetHashCode(), oException.Message, oException.StackTrace, true);
            return false;
        }
    }

    public static void TraceError(string sFormat, params object[] aoArg)
    {
        try
        {
            if (gtsDebugRealTime.TraceError || gtsDebugRealTime.TraceWarning || gtsDebugRealTime.TraceInfo || gtsDebugRealTime.TraceVerbose)
            {
            }
        }
        catch (System.Exception oException)
        {
            modOTError.LogError(oException, oException.GetHashCode(), oException.Message, oException.StackTrace, true);
        }
    }

    public static void TraceWarning(string sFormat, params object[] aoArg)
    {
        try
        {
            if (gtsDebugRealTime.TraceWarning || gtsDebugRealTime.TraceInfo || gtsDebugRealTime.TraceVerbose)
            {
            }
        }
        catch (System.Exception oException)
        {
            modOTError.LogError(oException, oException.GetHashCode(), oException.Message, oException.StackTrace, true);
        }
    }

    public static void TraceInfo(string sFormat, params object[] aoArg)
    {
        try
        {
            if (gtsDebugRealTime.TraceInfo || gtsDebugRealTime.TraceVerbose)
            {
            }
        }
        catch (System.Exception oException)
        {
            modOTError.LogError(oException, oException.GetHashCode(), oException.Message, oException.StackTrace, true);
        }
    }

    public static void TraceVerbose(string sFormat, params object[] aoArg)
    {
        try
        {
            if (gtsDebugRealTime.TraceVerbose)
            {
            }
        }
        catch (System.Exception oException)
        {
            modOTError.LogError(oException, oException.GetHashCode(), oException.Message, oException.StackTrace, true);
        }
    }

    public static void Log(string sEntry, params object[] aoArg)
    {
        try
        {
          modOTError.Log(sEntry, aoArg);
        }
        catch (System.Exception oException)
        {
            modOTError.LogError(oException, oException.GetHashCode(), oException.Message, oException.StackTrace, true);
        }
    }

    public static void LogException(System.Exception oException, bool bReport)
    {
        try
        {
            modOTError.LogException(oException, bReport);
        }
        catch (System.Exception oException2)
        {
            modOTError.LogError(oException2, oException2.GetHashCode(), oException2.Message, oException2.StackTrace, true);
        }
    }

    /// <summary>
    /// Steps through the range one day at a time and asks FutureSymbol which contract covers each
    /// day. A contract is added only when the symbol differs from the one just before it. For
    /// example, if days 1 to 40 give symbol A and days 41 to 90 give B, the list holds A then B. A
    /// symbol that comes back after another symbol is added again. The result is null on any
    /// exception.
    /// </summary>
    public static List<FutureContractInfo> GetNecessaryContracts(string sCommodity, string sTradingMonths,
        string sContractExpirationRule, string sContractRolloverRule, string sFirstNoticeRule,
        INSTradePeriodPC oTP, System.DateTime dBeginDate, System.DateTime dEndDate)
    {
        try
        {
            List<FutureContractInfo> listContracts;
            System.DateTime dTime;
            System.DateTime dExpirationDate;
            System.DateTime dRolloverDate;
            System.DateTime dFirstNoticeDate;
            string sSymbol;
            string sLastTradingSymbol = "";

            dTime = dBeginDate.Date;
            // Start dates before 2 January 1970 are raised to that day; dates after dEndDate give
            // an empty list.
            if (dTime < new System.DateTime(1970, 1, 2))
                dTime = new System.DateTime(1970, 1, 2);

            listContracts = new List<FutureContractInfo>(5);
            while (dTime <= dEndDate.Date)
            {
                // FutureSymbol takes its date by ref, so it works on a copy; dTime keeps stepping
                // by exactly one day, while bi, as returned, is what the contract's dates are
                // computed from.
                System.DateTime bi = dTime;
                sSymbol = VTUtility80.modFuturesUtils.FutureSymbol(sCommodity, sTradingMonths, ref bi);
                if (sSymbol != sLastTradingSymbol)
                {
                    sLastTradingSymbol = sSymbol;
                    dExpirationDate = VTUtility80.modFuturesUtils.CalcDateByRule(sContractExpirationRule, bi, oTP);
                    dFirstNoticeDate = VTUtility80.modFuturesUtils.CalcDateByRule(sFirstNoticeRule, bi, oTP);
                    // A rollover rule equal to the expiration rule, ignoring case, reuses the
                    // expiration date rather than computing it twice.
                    if (string.Compare(sContractExpirationRule, sContractRolloverRule, true) == 0)
                    {
                        dRolloverDate = dExpirationDate;
                    }
                    else
                    {
                        if (sContractRolloverRule.Length != 0)
                        {
                            dRolloverDate = VTUtility80.modFuturesUtils.CalcDateByRule(sContractRolloverRule, bi, oTP);
                        }
                        else
                        {
                            // With no rollover rule, the rollover date is taken from the
                            // expiration date by DateBarsAfter with an offset of -6.
                            dRolloverDate = oTP.DateBarsAfter(dExpirationDate, -6);
                        }
                    }
                    listContracts.Add(new FutureContractInfo(sSymbol, sCommodity, sTradingMonths, bi, dExpirationDate, dRolloverDate, dFirstNoticeDate));
                }
                dTime = dTime.AddDays(1);
            }

            return listContracts;
        }
        catch (System.Exception oException)
        {
            modOTError.LogError(oException, oException.GetHashCode(), oException.Message, oException.StackTrace, true);
            return null;
        }
    }
    /// <summary>
    /// Fills the four ref strings from the Commodities row and returns true if the row exists. The
    /// defaults are set before the EOF check, so an unknown commodity still leaves usable values:
    /// all twelve months, "Last Day Previous" for both expiration and first notice, and an empty
    /// rollover rule, which makes GetNecessaryContracts use its -6 fallback.
    /// </summary>
    public static bool GetCommodityInfo(string sCommodity,ref string sTradingMonths, ref string sContractExpirationRule, ref string sContractRolloverRule, ref string sContractFirstNoticeRule)
    {
        try
        {
            dao.Recordset oRS;
            // The commodity name is passed through SQLFixup before it goes into the query text.
            oRS = VTUtility80.modUtilityMain.goGlobals.gdbSymbols.OpenRecordset(string.Format("SELECT [LastTrading], [RolloverRule], [Months], [CCMonths], [FirstNotice] FROM [Commodities] WHERE [Commodity]='{0}'", VTUtility80.modDBUtils.SQLFixup(sCommodity)),
                dao.RecordsetTypeEnum.dbOpenDynaset, dao.RecordsetOptionEnum.dbForwardOnly, dao.LockTypeEnum.dbPessimistic);
            try
            {
                sTradingMonths = ALL_MONTHS;
                sContractExpirationRule = "Last Day Previous";
                sContractFirstNoticeRule = sContractExpirationRule;
                sContractRolloverRule = "";
                if (oRS.EOF)
                {
                    return false;
                }
                // Trading months come from CCMonths first, then Months, and fall back to all
                // months when both are empty or null.
                sTradingMonths = (string)VTUtility80.modDBUtils.ScreenForNull(oRS.Fields["CCMonths"].Value, "");
                if (sTradingMonths.Length == 0)
                {
                    sTradingMonths = (string)VTUtility80.modDBUtils.ScreenForNull(oRS.Fields["Months"].Value, "");
                    if (sTradingMonths.Length == 0)
                    {
                        sTradingMonths = ALL_MONTHS;
                    }
                }
                sContractRolloverRule = (string)VTUtility80.modDBUtils.ScreenForNull(oRS.Fields["RolloverRule"].Value, "");
                // Once a row is found, a null LastTrading or FirstNotice gives an empty rule, not
                // the default.
                sContractExpirationRule = (string)VTUtility80.modDBUtils.ScreenForNull(oRS.Fields["LastTrading"].Value, "");
                sContractFirstNoticeRule = (string)VTUtility80.modDBUtils.ScreenForNull(oRS.Fields["FirstNotice"].Value, "");

                sTradingMonths = sTradingMonths.Trim();
                sContractExpirationRule = sContractExpirationRule.Trim();
                sContractRolloverRule = sContractRolloverRule.Trim();
                sContractFirstNoticeRule = sContractFirstNoticeRule.Trim();
            }
            finally
            {
                // The recordset is closed on every path, including the early false return.
                oRS.Close();
            }
            return true;
        }
        catch (System.Exception oException)
        {
            modOTError.LogError(oException, oException.GetHashCode(), oException.Message, oException.StackTrace, true);
            return false;
        }
    }

    /// <summary>
    /// A single contract is returned whatever the date. Otherwise contract i covers dates from the
    /// previous contract's rollover up to, but not including, its own. For example, with rollovers
    /// 10 Mar, 10 Jun and 10 Sep, 1 Apr gives the second contract and 1 Mar gives the first. A date
    /// on or after 10 Sep gives null. An empty list fails at index 0 and also returns null through
    /// the catch.
    /// </summary>
    public static FutureContractInfo GetContractForDate(List<FutureContractInfo> listContracts, System.DateTime dDate)
    {
        try
        {
            int i;
            if (listContracts.Count == 1)
            {
                return listContracts[0];
            }
            else
            {
                for (i = 1; i < listContracts.Count; i++)
                {
                    if (dDate >= listContracts[i - 1].RolloverDate && dDate < listContracts[i].RolloverDate)
                    {
                        return listContracts[i];
                    }
                }
                if (dDate < listContracts[0].RolloverDate)
                {
                    return listContracts[0];
                }
                else
                {
                    return null;
                }
            }
        }
        catch (System.Exception oException)
        {
            modOTError.LogError(oException, oException.GetHashCode(), oException.Message, oException.StackTrace, true);
            return null;
        }
    }

    /// <summary>
    /// Returns the first contract whose symbol matches in a case-insensitive, current-culture
    /// comparison, or null. The one-element branch gives the same result as the loop.
    /// </summary>
    public static FutureContractInfo GetContractBySymbol(List<FutureContractInfo> listContracts, string sSymbol)
    {
        try
        {
            int i;
            if (listContracts.Count == 1)
            {
                if (listContracts[0].Symbol.Equals(sSymbol, System.StringComparison.CurrentCultureIgnoreCase))
                    return listContracts[0];
            }
            else
            {
                for (i = 0; i < listContracts.Count; i++)
                {
                    if (listContracts[i].Symbol.Equals(sSymbol, System.StringComparison.CurrentCultureIgnoreCase))
                    {
                        return listContracts[i];
                    }
                }
            }
            return null;
        }
        catch (System.Exception oException)
        {
            modOTError.LogError(oException, oException.GetHashCode(), oException.Message, oException.StackTrace, true);
            return null;
        }
    }

    /// <summary>
    /// Twelve month letters, used whenever a commodity has no months of its own.
    /// </summary>
    private const string ALL_MONTHS = "FGHJKMNQUVXZ";
};
