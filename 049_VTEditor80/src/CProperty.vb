Namespace Global.Editor

  ''' <summary>
  ''' Marks a member of the script language as a function the editor offers to scripts.
  ''' </summary>
  <AttributeUsage(AttributeTargets.Method Or AttributeTargets.Property, AllowMultiple:=False, Inherited:=False)> _
  Public NotInheritable Class COTLanguageFunctions
    Inherits Attribute
  End Class

  ''' <summary>
  ''' Describes a script language function to the editor: its short name, the class that computes
  ''' it, its category (Indicator, Plugins, Math, Market Breadth...), the default arguments, the
  ''' plug-in's name, the price fields it reads ("O,H,L,C") and whether it serves longs, shorts or
  ''' both.
  ''' </summary>
  <AttributeUsage(AttributeTargets.Method Or AttributeTargets.Property, AllowMultiple:=True, Inherited:=False)> _
  Public NotInheritable Class CProperty
    Inherits Attribute

    ''' <summary>
    ''' Longs = 1 and Shorts = 2 combine into Both. The other names are the spellings the
    ''' function files use for the same four values.
    ''' </summary>
    Public Enum enuLongsShorts
      None = 0
      Longs = 1
      Shorts = 2
      Both = 3

      [Short] = Shorts
      Show = Both
      High = Longs
      Low = Shorts
      mlNone = None
      mlLongs = Longs
      mlShorts = Shorts
      mlBoth = Both
      modeLongsOnly = Longs
      modeShortsOnly = Shorts
      modeBoth = Both
      rNone = Longs
      rPrefix = Shorts
      rSuffix = Both
      eNone = None
      eLongsOnly = Longs
      eShortsOnly = Shorts
      eEither = Both
      enuNone = None
      enuLongOnly = Longs
      enuShortOnly = Shorts
      enuLongOrShort = Both
      ltLONGS = Longs
      ltSHORTS = Shorts
      ltBOTH = Both
      shDefault = Both
      shLongs = Longs
      shShorts = Shorts
      shBoth = Both
    End Enum

    Private ReadOnly msName As String
    Private ReadOnly msClass As String
    Private ReadOnly msCategory As String
    Private ReadOnly msDefaults As String
    Private ReadOnly msPluginName As String
    Private ReadOnly msFields As String
    Private ReadOnly mnLongsShorts As enuLongsShorts
    Private ReadOnly msHelp As String
    Private ReadOnly mnExcludedUserType As Enums.ExcludedUserType

    Public Sub New(ByVal sName As String, ByVal sClass As String, ByVal sCategory As String, Optional ByVal sDefaults As String = "", Optional ByVal sPluginName As String = "", Optional ByVal sFields As String = "", Optional ByVal nLongsShorts As enuLongsShorts = enuLongsShorts.Both, Optional ByVal sHelp As String = "", Optional ByVal nExcludedUserType As Enums.ExcludedUserType = Enums.ExcludedUserType.None)
      msName = sName
      msClass = sClass
      msCategory = sCategory
      msDefaults = sDefaults
      msPluginName = sPluginName
      msFields = sFields
      mnLongsShorts = nLongsShorts
      msHelp = sHelp
      mnExcludedUserType = nExcludedUserType
    End Sub

  End Class

End Namespace

Namespace Global.Editor.Enums

  ''' <summary>
  ''' The user types (a bit each) for whom the editor hides a function.
  ''' </summary>
  Public Enum ExcludedUserType
    None = 0
  End Enum

End Namespace
