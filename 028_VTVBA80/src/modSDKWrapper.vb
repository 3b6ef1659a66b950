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

End Module
