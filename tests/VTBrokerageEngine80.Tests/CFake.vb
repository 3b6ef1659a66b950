Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies

''' Stands in for an interface the engine is handed by the program (signal watch, data manager,
''' OT utility): it records each call and answers a value set for that member, else the default
''' of the member's type.
Public Class CFake(Of T)
    Inherits RealProxy

    Public ReadOnly Calls As New List(Of String)
    Public ReadOnly Answers As New Dictionary(Of String, Object)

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
        End SyncLock
        If Not Answers.TryGetValue(oMethod.Name, oResult) AndAlso oMethod.ReturnType.IsValueType AndAlso oMethod.ReturnType IsNot GetType(Void) Then
            oResult = Activator.CreateInstance(oMethod.ReturnType)
        End If
        Return New ReturnMessage(oResult, oCall.Args, oCall.ArgCount, oCall.LogicalCallContext, oCall)
    End Function

End Class
