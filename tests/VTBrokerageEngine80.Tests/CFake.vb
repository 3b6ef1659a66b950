Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Proxies

''' Stands in for an interface the engine is handed by the program (signal watch, data manager,
''' OT utility): it records each call and answers a value set for that member, else the default
''' of the member's type. An answer that is a Func(Of Object(), Object) is called with the
''' arguments, so it can fill ByRef ones. The stand-in also passes as any other interface the
''' engine casts it to (a paper client is also its analyze notify).
Public Class CFake(Of T)
    Inherits RealProxy
    Implements IRemotingTypeInfo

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
        Dim aoArgs() As Object = oCall.Args

        SyncLock Calls
            Calls.Add(oMethod.Name & "(" & String.Join(",", aoArgs.Select(Function(o) If(o Is Nothing, "", o.ToString()))) & ")")
        End SyncLock
        If Not Answers.TryGetValue(oMethod.Name, oResult) AndAlso oMethod.ReturnType.IsValueType AndAlso oMethod.ReturnType IsNot GetType(Void) Then
            oResult = Activator.CreateInstance(oMethod.ReturnType)
        End If
        If TypeOf oResult Is Func(Of Object(), Object) Then oResult = CType(oResult, Func(Of Object(), Object))(aoArgs)
        Return New ReturnMessage(oResult, aoArgs, oCall.ArgCount, oCall.LogicalCallContext, oCall)
    End Function

    Public Property TypeName As String Implements IRemotingTypeInfo.TypeName

    Public Function CanCastTo(ByVal oType As Type, ByVal oObject As Object) As Boolean Implements IRemotingTypeInfo.CanCastTo
        Return oType.IsInterface OrElse oType.IsAssignableFrom(GetType(T))
    End Function

End Class
