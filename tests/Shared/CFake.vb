Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies

''' Stands in for an interface that a part is handed by the program (OT utility, process status,
''' signal watch, data manager, a symbol's information, window): it records each call with its
''' arguments and answers the value set for that member, or what its handler returns (a handler may
''' fill ByRef arguments), else the default of the member's type. It also passes as any other
''' interface the part casts it to.
Public Class CFake(Of T)
    Inherits RealProxy
    Implements IRemotingTypeInfo

    Public ReadOnly Calls As New List(Of String)
    Public ReadOnly Answers As New Dictionary(Of String, Object)
    Public ReadOnly Handlers As New Dictionary(Of String, Func(Of Object(), Object))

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
        Dim aoArgs() As Object = oCall.Args
        Dim oResult As Object = Nothing
        Dim fnHandler As Func(Of Object(), Object) = Nothing

        SyncLock Calls
            Calls.Add(oMethod.Name & "(" & String.Join(",", aoArgs.Select(Function(o) If(o Is Nothing, "", o.ToString()))) & ")")
        End SyncLock
        If Handlers.TryGetValue(oMethod.Name, fnHandler) Then
            oResult = fnHandler(aoArgs)
        ElseIf Not Answers.TryGetValue(oMethod.Name, oResult) AndAlso oMethod.ReturnType.IsValueType AndAlso oMethod.ReturnType IsNot GetType(Void) Then
            oResult = Activator.CreateInstance(oMethod.ReturnType)
        End If
        Return New ReturnMessage(oResult, aoArgs, aoArgs.Length, oCall.LogicalCallContext, oCall)
    End Function

    Public Property TypeName As String Implements IRemotingTypeInfo.TypeName

    Public Function CanCastTo(ByVal oType As Type, ByVal oObject As Object) As Boolean Implements IRemotingTypeInfo.CanCastTo
        Return oType.IsInterface OrElse oType.IsAssignableFrom(GetType(T))
    End Function

End Class
