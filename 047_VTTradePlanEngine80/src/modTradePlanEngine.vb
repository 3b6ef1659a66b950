''' <summary>
''' What the trade plan engine shares between its managers: the live managers, so that a change
''' of licence reaches all of them.
''' </summary>
Public Module modTradePlanEngine

    Private ReadOnly mcolManagers As New List(Of WeakReference)

    Friend Sub RegisterManager(ByVal oManager As CTradePlanManager)
        SyncLock mcolManagers
            mcolManagers.RemoveAll(Function(oRef) Not oRef.IsAlive)
            mcolManagers.Add(New WeakReference(oManager))
        End SyncLock
    End Sub

    Friend Sub UnregisterManager(ByVal oManager As CTradePlanManager)
        SyncLock mcolManagers
            mcolManagers.RemoveAll(Function(oRef) Not oRef.IsAlive OrElse oRef.Target Is oManager)
        End SyncLock
    End Sub

    ''' <summary>
    ''' After the licence changed: every live manager re-reads the strategies, stops and
    ''' indicators it may offer.
    ''' </summary>
    Public Sub ReInitSecurity()
        Dim colManagers As New List(Of CTradePlanManager)

        SyncLock mcolManagers
            For Each oRef As WeakReference In mcolManagers
                If oRef.IsAlive Then colManagers.Add(CType(oRef.Target, CTradePlanManager))
            Next
        End SyncLock

        For Each oManager As CTradePlanManager In colManagers
            CType(oManager, VTBase80.ITradePlanManager).UpdateSDKCollections()
        Next
    End Sub

End Module
