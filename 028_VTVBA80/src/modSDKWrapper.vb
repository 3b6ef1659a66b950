Option Strict On

''' <summary>
''' The SDK wrapper: the DLL of script functions that stand for the SDK's plug-in indicators, which
''' every script build links when it is built.
''' </summary>
Public Module modSDKWrapper

    Private msOutPutDllPath As String = ""

    ''' <summary>True once the wrapper DLL is built.</summary>
    Public ReadOnly Property SDKCompiled() As Boolean
        Get
            Return msOutPutDllPath.Length > 0 AndAlso IO.File.Exists(msOutPutDllPath)
        End Get
    End Property

    ''' <summary>The wrapper DLL ("" until it is built).</summary>
    Public ReadOnly Property OutPutDllPath() As String
        Get
            Return msOutPutDllPath
        End Get
    End Property

    Private ReadOnly mcolWrappers As New SortedList(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private mdLastModified As Date = Date.MinValue

    ''' <summary>
    ''' Adds (or replaces) the script function CCreateWrapper wrote for the SDK plug-in sProgID;
    ''' dDllModified is the plug-in DLL's last write time, the newest of which is Modified.
    ''' </summary>
    Public Sub AddToModule(ByVal sWrapper As String, ByVal sProgID As String, ByVal dDllModified As Date)
        mcolWrappers(sProgID) = sWrapper
        If dDllModified > mdLastModified Then mdLastModified = dDllModified
    End Sub

    ''' <summary>The SDKWrapper module's text: every function added, in ProgId order.</summary>
    Public ReadOnly Property ModuleCode() As String
        Get
            Return "Public Module SDKWrapper" & vbCrLf & String.Join(vbCrLf, mcolWrappers.Values) & "End Module" & vbCrLf
        End Get
    End Property

    ''' <summary>The newest last write time of the SDK plug-ins added (Date.MinValue when none).</summary>
    Public ReadOnly Property Modified() As Date
        Get
            Return mdLastModified
        End Get
    End Property

End Module
