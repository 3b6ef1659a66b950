using System;

/// <summary>
/// One contract of a futures chain (RTUtils.GetNecessaryContracts): its symbol, the day it was
/// found from, and the dates its rules give. A continuous contract takes its bars from the
/// contract until its rollover date.
/// </summary>
public class FutureContractInfo
{
    private string msSymbol;
    private string msCommodity;
    private string msTradingMonths;
    private System.DateTime mdBaseDate;
    private System.DateTime mdExpirationDate;
    private System.DateTime mdRolloverDate;
    private System.DateTime mdFirstNoticeDate;

    public FutureContractInfo(string sSymbol, string sCommodity, string sTradingMonths, System.DateTime dBaseDate,
        System.DateTime dExpirationDate, System.DateTime dRolloverDate, System.DateTime dFirstNoticeDate)
    {
        this.msSymbol = sSymbol;
        this.msCommodity = sCommodity;
        this.msTradingMonths = sTradingMonths;
        this.mdBaseDate = dBaseDate;
        this.mdExpirationDate = dExpirationDate;
        this.mdRolloverDate = dRolloverDate;
        this.mdFirstNoticeDate = dFirstNoticeDate;
    }

    public string Symbol
    {
        get { return msSymbol; }
    }

    public string Commodity
    {
        get { return msCommodity; }
    }

    public System.DateTime ExpirationDate
    {
        get { return mdExpirationDate; }
    }

    public System.DateTime RolloverDate
    {
        get { return mdRolloverDate; }
    }
}
