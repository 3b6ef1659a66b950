/*
 * Adds three stream options on top of the base server settings, read after the base settings so a
 * missing main server throws first. Their keys are fixed, "SSBidAsk", "SSResetBidAsk" and
 * "SSBadTickLevel", without the prefix. Both loaders use the defaults true, false and 6.
 */
using System.Collections.Specialized;
using VTUtility80;

internal class StreamServerSettings : ServerSettings
{
    public bool ForceBidAsk;
    public bool ResetBidAsk;
    public int BadTickLevel;

    public StreamServerSettings(string sPrefix, int nDefaultRemotePort, int nDefaultLocalPort, int nDefaultStackSize) :
        base(sPrefix, nDefaultRemotePort, nDefaultLocalPort, nDefaultStackSize)
    {
    }

    public override void LoadFromIniFile(string sIniFile)
    {
        base.LoadFromIniFile(sIniFile);
        ForceBidAsk = CIni.LoadStringBooleanFromIni(sIniFile, "DalrizaRT", "SSBidAsk", true);
        ResetBidAsk = CIni.LoadStringBooleanFromIni(sIniFile, "DalrizaRT", "SSResetBidAsk", false);
        // A non-numeric SSBadTickLevel throws from int.Parse.
        BadTickLevel = int.Parse(CIni.LoadStringFromIni(sIniFile, "DalrizaRT", "SSBadTickLevel", "6"));
    }

    public override void LoadFromCollection(StringDictionary settings)
    {
        base.LoadFromCollection(settings);
        ForceBidAsk = GetBooleanValue(settings, "SSBidAsk", true);
        ResetBidAsk = GetBooleanValue(settings, "SSResetBidAsk", false);
        BadTickLevel = GetIntValue(settings, "SSBadTickLevel", 6);
    }
}
