Imports System.Reflection
Imports System.Windows.Forms

Namespace Global.Editor

  ''' <summary>
  ''' The script editor's text box, and what it knows of the script language: the functions of
  ''' VTLanguage80 marked COTLanguageFunctions (by name and by their CProperty short names), the
  ''' functions of the SDK wrapper added to it, the VB.NET keywords and constants.
  ''' </summary>
  Public Class TextEditorControl
    Inherits RichTextBox

    Private Const LANGUAGE_ASSEMBLY As String = "VTLanguage80"

    Private Shared ReadOnly moLock As New Object
    ''' <summary>Function name to its forms.</summary>
    Private Shared mcolFunctions As Dictionary(Of String, List(Of CMethodSignature))
    ''' <summary>Short name (CProperty) to the function's name.</summary>
    Private Shared mcolOtherNames As Dictionary(Of String, String)
    ''' <summary>Every name of the language: functions, properties and short names.</summary>
    Private Shared mcolKeywords As HashSet(Of String)

    Private Shared ReadOnly masDotNetKeywords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
      "AddHandler", "AddressOf", "Alias", "And", "AndAlso", "As", "Boolean", "ByRef", "Byte", "ByVal", "Call", "Case", "Catch",
      "CBool", "CByte", "CChar", "CDate", "CDbl", "CDec", "Char", "CInt", "Class", "CLng", "CObj", "Const", "Continue", "CSByte",
      "CShort", "CSng", "CStr", "CType", "CUInt", "CULng", "CUShort", "Date", "Decimal", "Declare", "Default", "Delegate", "Dim",
      "DirectCast", "Do", "Double", "Each", "Else", "ElseIf", "End", "EndIf", "Enum", "Erase", "Error", "Event", "Exit", "False",
      "Finally", "For", "Friend", "Function", "Get", "GetType", "GetXMLNamespace", "Global", "GoSub", "GoTo", "Handles", "If",
      "Implements", "Imports", "In", "Inherits", "Integer", "Interface", "Is", "IsNot", "Let", "Lib", "Like", "Long", "Loop", "Me",
      "Mod", "Module", "MustInherit", "MustOverride", "MyBase", "MyClass", "Namespace", "Narrowing", "New", "Next", "Not", "Nothing",
      "NotInheritable", "NotOverridable", "Object", "Of", "On", "Operator", "Option", "Optional", "Or", "OrElse", "Out", "Overloads",
      "Overridable", "Overrides", "ParamArray", "Partial", "Private", "Property", "Protected", "Public", "RaiseEvent", "ReadOnly",
      "ReDim", "REM", "RemoveHandler", "Resume", "Return", "SByte", "Select", "Set", "Shadows", "Shared", "Short", "Single",
      "Static", "Step", "Stop", "String", "Structure", "Sub", "SyncLock", "Then", "Throw", "To", "True", "Try", "TryCast", "TypeOf",
      "UInteger", "ULong", "UShort", "Using", "Variant", "Wend", "When", "While", "Widening", "With", "WithEvents", "WriteOnly", "Xor"}

    ''' <summary>
    ''' Adds the functions of the SDK wrapper assembly (its modules' public shared functions) to the
    ''' language the editor and the parser know.
    ''' </summary>
    Public Sub AddSDKWrapperIntoCollection(ByVal sDllPath As String)
      LoadFunctions()
      SyncLock moLock
        For Each tType As Type In Assembly.LoadFrom(sDllPath).GetExportedTypes
          For Each oMethod As MethodInfo In tType.GetMethods(BindingFlags.Public Or BindingFlags.Static Or BindingFlags.DeclaredOnly)
            If Not oMethod.IsSpecialName Then AddFunction(oMethod)
          Next
        Next
      End SyncLock
    End Sub

    ''' <summary>
    ''' The function a short name stands for ("SMA" gives "MovingAverageSimple"); any other name as
    ''' it is.
    ''' </summary>
    Public Shared Function GetOtherName(ByVal sName As String) As String
      LoadFunctions()
      Dim sOther As String = Nothing
      If Not mcolFunctions.ContainsKey(sName) AndAlso mcolOtherNames.TryGetValue(sName, sOther) Then Return sOther
      Return sName
    End Function

    ''' <summary>The forms of a language function (by its name or short name); False if it is none.</summary>
    Public Shared Function GetSignatures(ByVal sToken As String, ByRef asIdentifiers() As CMethodSignature) As Boolean
      LoadFunctions()
      Dim colForms As List(Of CMethodSignature) = Nothing
      If mcolFunctions.TryGetValue(GetOtherName(sToken), colForms) Then
        asIdentifiers = colForms.ToArray
        Return True
      End If
      asIdentifiers = Nothing
      Return False
    End Function

    ''' <summary>True for a name of the script language (function, property or short name).</summary>
    Public Shared Function IsValidKeyWord(ByVal sName As String) As Boolean
      LoadFunctions()
      Return mcolKeywords.Contains(sName)
    End Function

    Public Shared Function IsValidDotNetKeyWord(ByVal sToken As String) As Boolean
      Return masDotNetKeywords.Contains(sToken)
    End Function

    ''' <summary>
    ''' True for a constant of VB.NET (True, False, Nothing and the constants of the
    ''' Microsoft.VisualBasic Constants module), with its type in oType.
    ''' </summary>
    Public Shared Function IsValidConstant(ByVal sToken As String, ByRef oType As Type) As Boolean
      Select Case sToken.ToLowerInvariant
        Case "true", "false"
          oType = GetType(Boolean)
          Return True
        Case "nothing"
          oType = GetType(Object)
          Return True
      End Select
      Dim oField As FieldInfo = GetType(Microsoft.VisualBasic.Constants).GetField(sToken, BindingFlags.Public Or BindingFlags.Static Or BindingFlags.IgnoreCase)
      If oField Is Nothing Then Return False
      oType = oField.FieldType
      Return True
    End Function

    ''' <summary>
    ''' Reads the script language once, from the VTLanguage80 assembly beside the program.
    ''' </summary>
    Private Shared Sub LoadFunctions()
      SyncLock moLock
        If mcolFunctions IsNot Nothing Then Exit Sub
        mcolFunctions = New Dictionary(Of String, List(Of CMethodSignature))(StringComparer.OrdinalIgnoreCase)
        mcolOtherNames = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        mcolKeywords = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        Dim oLanguage As Assembly = AppDomain.CurrentDomain.GetAssemblies.FirstOrDefault(Function(a) a.GetName.Name = LANGUAGE_ASSEMBLY)
        If oLanguage Is Nothing Then oLanguage = Assembly.Load(LANGUAGE_ASSEMBLY)
        For Each tType As Type In oLanguage.GetExportedTypes
          For Each oMember As MemberInfo In tType.GetMembers(BindingFlags.Public Or BindingFlags.Static)
            If Not oMember.IsDefined(GetType(COTLanguageFunctions), False) Then Continue For
            mcolKeywords.Add(oMember.Name)
            If TypeOf oMember Is MethodInfo Then AddFunction(CType(oMember, MethodInfo))
            For Each oProperty As CProperty In oMember.GetCustomAttributes(GetType(CProperty), False)
              If oProperty.Name.Length > 0 AndAlso Not mcolOtherNames.ContainsKey(oProperty.Name) Then
                mcolOtherNames.Add(oProperty.Name, oMember.Name)
                mcolKeywords.Add(oProperty.Name)
              End If
            Next
          Next
        Next
      End SyncLock
    End Sub

    Private Shared Sub AddFunction(ByVal oMethod As MethodInfo)
      Dim colForms As List(Of CMethodSignature) = Nothing
      If Not mcolFunctions.TryGetValue(oMethod.Name, colForms) Then
        colForms = New List(Of CMethodSignature)
        mcolFunctions.Add(oMethod.Name, colForms)
      End If
      colForms.Add(New CMethodSignature(oMethod))
      mcolKeywords.Add(oMethod.Name)
    End Sub

  End Class

End Namespace
