/*
 * Reads one server group's connection settings, either from the "DalrizaRT" section of an ini file
 * or from a StringDictionary. Every key starts with the prefix given at construction. Main and
 * backup servers are read as numbered keys from 1 upward, and each list ends at the first missing
 * or empty number. A loader must run before MainServers, BackupServers, LocalPort or StackSize are
 * read. Subclasses override both loaders and call the base first.
 */
using System;
using System.Collections.Specialized;
using VTUtility80;

internal class ServerSettings
{
    public StringCollection MainServers;
    public StringCollection BackupServers;
    public bool Model2;
    public int LocalPort;
    public int StackSize;

    /// <summary>
    /// For example, prefix "P" gives the keys "PModel2", "P1", "P2", "PBak1", "PLocalPort" and
    /// "PStackSize".
    /// </summary>
    private string msPrefix;
    private int mnDefaultLocalPort;
    private int mnDefaultRemotePort;
    private int mnDefaultStackSize;

    public ServerSettings(string sPrefix, int nDefaultRemotePort, int nDefaultLocalPort, int nDefaultStackSize)
    {
        this.mnDefaultLocalPort = nDefaultLocalPort;
        this.mnDefaultRemotePort = nDefaultRemotePort;
        this.mnDefaultStackSize = nDefaultStackSize;
        this.msPrefix = sPrefix;
    }

    /// <summary>
    /// The port of a server given without one.
    /// </summary>
    public int DefaultRemotePort
    {
        get { return mnDefaultRemotePort; }
    }

    /// <summary>
    /// A value that is not a number for LocalPort or StackSize throws from int.Parse, and the
    /// exception is not caught here.
    /// </summary>
    public virtual void LoadFromIniFile(string sIniFile)
    {
        int i;
        string sItem, sValue;

        sItem = msPrefix + "Model2";
        Model2 = CIni.LoadStringBooleanFromIni(sIniFile, "DalrizaRT", sItem, false);

        MainServers = new StringCollection();
        for (i = 1; i < int.MaxValue; i++)
        {
            sItem = msPrefix + i.ToString();
            sValue = CIni.LoadStringFromIni(sIniFile, "DalrizaRT", sItem, "");
            if (sValue.Length == 0)
            {
                break;
            }
            MainServers.Add(sValue);
        }
        // At least one main server is required; the message names the first key that was missing,
        // e.g. "P1".
        if (MainServers.Count == 0)
        {
            throw new System.ApplicationException(string.Format("Server settings not found ({0}).", sItem));
        }
        // Backup servers are optional, so this list may stay empty.
        BackupServers = new StringCollection();
        for (i = 1; i < int.MaxValue; i++)
        {
            sItem = msPrefix + "Bak" + i.ToString();
            sValue = CIni.LoadStringFromIni(sIniFile, "DalrizaRT", sItem, "");
            if (sValue.Length == 0)
            {
                break;
            }
            BackupServers.Add(sValue);
        }
        sItem = msPrefix + "LocalPort";
        sValue = CIni.LoadStringFromIni(sIniFile, "DalrizaRT", sItem, mnDefaultLocalPort.ToString());
        LocalPort = int.Parse(sValue);
        sItem = msPrefix + "StackSize";
        // In this loader the stack size falls back to "5000".
        sValue = CIni.LoadStringFromIni(sIniFile, "DalrizaRT", sItem, "5000");
        StackSize = int.Parse(sValue);
    }

    /// <summary>
    /// Follows the same key scheme and list-ending rule as the ini loader. StringDictionary matches
    /// keys regardless of case.
    /// </summary>
    public virtual void LoadFromCollection(StringDictionary settings)
    {
        int i;
        string sItem, sValue;

        sItem = msPrefix + "Model2";
        Model2 = GetBooleanValue(settings, sItem, false);

        MainServers = new StringCollection();
        for (i = 1; i < int.MaxValue; i++)
        {
            sItem = msPrefix + i.ToString();
            sValue = GetStringValue(settings, sItem, "");
            if (sValue.Length == 0)
            {
                break;
            }
            MainServers.Add(sValue);
        }
        if (MainServers.Count == 0)
        {
            throw new System.ApplicationException(string.Format("Server settings not found ({0}).", sItem));
        }
        BackupServers = new StringCollection();
        for (i = 1; i < int.MaxValue; i++)
        {
            sItem = msPrefix + "Bak" + i.ToString();
            sValue = GetStringValue(settings, sItem, "");
            if (sValue.Length == 0)
            {
                break;
            }
            BackupServers.Add(sValue);
        }
        sItem = msPrefix + "LocalPort";
        LocalPort = GetIntValue(settings, sItem, this.mnDefaultLocalPort);

        sItem = msPrefix + "StackSize";
        StackSize = GetIntValue(settings, sItem, this.mnDefaultStackSize);
    }

    protected bool GetBooleanValue(StringDictionary settings, string sItem, bool bDefault)
    {
        if (!settings.ContainsKey(sItem))
        {
            return bDefault;
        }
        // Only "True", in any case, counts as true; any other value, such as "1" or "yes", gives
        // false.
        return string.Compare(settings[sItem], bool.TrueString, true) == 0;
    }
    protected int GetIntValue(StringDictionary settings, string sItem, int nDefault)
    {
        if (!settings.ContainsKey(sItem))
        {
            return nDefault;
        }
        // A present but non-numeric value throws FormatException to the caller rather than falling
        // back to nDefault.
        return int.Parse(settings[sItem]);
    }
    protected string GetStringValue(StringDictionary settings, string sItem, string sDefault)
    {
        if (!settings.ContainsKey(sItem))
        {
            return sDefault;
        }
        return settings[sItem];
    }
}
