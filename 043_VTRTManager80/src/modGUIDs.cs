using System;


namespace VTRTManager80
{
  internal static class modGUIDs
  {
    /// <summary>
    /// Uses the older "50" name, matching the ProgId on RTManager.
    /// </summary>
    public const string PROJECT_NAME = "VTRTManager50";

    //---------------------------------------------------------------
    // ** Assembly Guid
    // The GUID of this module
    // To generate, insert a New Guid with "Shift+Ctrl-G" and remove the symbols } and {
    //--------------------------------------------------------------
    public const string ASSEMBLY_GUID = "FB851FE6-AD94-45F1-95EE-8C91E0D775B0";
    //---------------------------------------------------------------
    // ** Class RTManager
    //--------------------------------------------------------------
    //     PUBLIC GUID (CLSID): You need it to refer in VB
    //       CreateObject ("VTRTManager.RTManager")
    //       To generate, insert a New Guid with "Shift+Ctrl-G" and remove the symbols } and {
    public const string RTMANAGER_GUID = "E2145CBF-E4E2-4E48-A0BD-066B4FC09B15";
  }
}
