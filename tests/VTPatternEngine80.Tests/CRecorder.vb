Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies

''' <summary>
''' Stands in for an interface the program hands to the engine (the chart's plot and picture, the
''' process status): it keeps each call, as text and with its arguments, and answers the default of
''' the member's type.
''' </summary>
Public Class CRecorder(Of T)
    Inherits RealProxy

    Public ReadOnly Calls As New List(Of String)
    Public ReadOnly Args As New List(Of Object())

    Public Sub New()
        MyBase.New(GetType(T))
    End Sub

    Public ReadOnly Property Instance As T
        Get
            Return CType(GetTransparentProxy(), T)
        End Get
    End Property

    Public Overrides Function Invoke(ByVal oMessage As IMessage) As IMessage
        Dim oCall As IMethodCallMessage = CType(oMessage, IMethodCallMessage)
        Dim oMethod As Reflection.MethodInfo = CType(oCall.MethodBase, Reflection.MethodInfo)
        Dim oResult As Object = Nothing

        SyncLock Calls
            Calls.Add(oMethod.Name & "(" & String.Join(",", oCall.Args.Select(Function(o) If(o Is Nothing, "", o.ToString()))) & ")")
            Args.Add(oCall.Args)
        End SyncLock
        If oMethod.ReturnType.IsValueType AndAlso oMethod.ReturnType IsNot GetType(Void) Then oResult = Activator.CreateInstance(oMethod.ReturnType)
        Return New ReturnMessage(oResult, oCall.Args, oCall.ArgCount, oCall.LogicalCallContext, oCall)
    End Function

End Class
