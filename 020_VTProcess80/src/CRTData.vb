' Implements the data-source selection, load-status checks, notifier tracking and symbol-group
' membership of a real-time data object that is exposed as a COM class and through the IOTRTData
' and IOTDataNotify interfaces. Selecting a data source fetches a load/save object from the
' process callback and records whether the source is native. The per-periodicity records in
' maryPCS then drive the loaded, saved, initial-load and outdated checks. Objects that want
' notifications are kept in mcolNotify and mcolNotifyTicks through AddReference and FreeReference.
' For a multi-symbol group or a pair trader, the status properties instead aggregate over child
' objects in mcolRTData, which the AddSymbol methods fill with references from goDataServer. Most
' members catch an exception only when FilterNativeException accepts it, log it, and then return
' the type's default value.
Option Strict Off
Option Explicit On
Imports VTUtility80.modUtilityMain
Imports VTUtility80.CProgressStatus
Imports VTBase80.modEventLog
Imports VCheck.modGlobals
Imports VTBase80.modLookup
Imports VTBase80.modPeriodicity
Imports VTBase80.modFunctionNameArrays
Imports VTBase80.modOTError
Imports VTExchangeMgr80.CSymbolRecord
Imports VTVotingEngine80
Imports VTBase80
Imports VTUtility80

<ComClass("FB20A772-B908-4CB3-814F-D15CC704FA45", "DF19DF85-7AFD-4E55-9D43-FDBAEABE7BFF")> _
Partial Public Class CRTData
    Implements IOTRTData 'Implements VT 8.0 plug-in
    Implements IOTDataNotify

#Region " Data Requests "
    ''' <summary>
    ''' Stores the source and path and resolves the load/save object without first asking for login
    ''' info, as SetDataSource does. Both fields are written before the lookup, so they keep the new
    ''' values even when no load/save object is found.
    ''' </summary>
    Public Sub SetDataSourceDirect(ByVal sDataSource As String, ByVal sDataPath As String)

        Dim sCallStack As String = String.Empty

        Try

            msDataSource = sDataSource
            msDataPath = sDataPath

            moLoadSave = goOTProcessCallback.GetLoadSave(sDataSource, sDataPath)
            ' With no load/save object, the source is treated as non-native and moLoadSave stays
            ' Nothing. Code that runs after this call must not assume that moLoadSave is set.
            If moLoadSave Is Nothing Then

                mbNativeDataSource = False
                Exit Sub

            End If
            ' The source is native only when the vendor name equals this one name, ignoring case
            ' (CompareMethod.Text). Any other vendor leaves the flag False, which makes
            ' DataLoadDonePC report True for every periodicity.
            mbNativeDataSource = StrComp(moLoadSave.VendorName, "Dalriza", CompareMethod.Text) = 0

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sCallStack)

            ' This handler runs only when the When filter, FilterNativeException, returns True.
            ' Otherwise the exception goes to the caller and is not logged. The log entry joins
            ' the managed stack trace with whatever text sCallStack holds after the filter has
            ' run.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)

        End Try

    End Sub

    ''' <summary>
    ''' Does the same data-source selection as SetDataSourceDirect. Before that, it asks the process
    ''' callback for login info, passing sServer and sPassWord and passing Nothing for the other
    ''' arguments.
    ''' </summary>
    Public Sub SetDataSource(ByVal sDataSource As String, ByVal sDataPath As String)

        Dim sCallStack As String = String.Empty
        Dim bSetupSave As Boolean
        Dim sServer As String
        Dim sPassWord As String

        Try

            bSetupSave = False

            goOTProcessCallback.GetLoginInfo(sServer, _
                                    Nothing, _
                                    Nothing, _
                                    Nothing, _
                                    Nothing, _
                                    sPassWord, _
                                    Nothing, _
                                    Nothing)

            msDataSource = sDataSource
            msDataPath = sDataPath

            moLoadSave = goOTProcessCallback.GetLoadSave(sDataSource, sDataPath)
            If moLoadSave Is Nothing Then

                mbNativeDataSource = False
                Exit Sub

            End If

            mbNativeDataSource = StrComp(moLoadSave.VendorName, "Dalriza", CompareMethod.Text) = 0

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sCallStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)

        End Try

    End Sub

#End Region

#Region " Group Properties "
    ''' <summary>
    ''' OldParameters is backed by msOldParameters. Only the getter sits in the logging handler, and
    ''' after a handled exception it returns Nothing.
    ''' </summary>
    Public Property OldParameters() As String
        Get
            Dim sCallStack As String = String.Empty

            Try
                OldParameters = msOldParameters

            Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sCallStack)

                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)

            End Try

        End Get
        Set(ByVal sOldParameters As String)
            msOldParameters = sOldParameters

        End Set
    End Property

    ''' <summary>
    ''' FLFieldInterestHandle is backed by mlFLFieldInterestHandle. After a handled exception the
    ''' getter returns 0.
    ''' </summary>
    Public Property FLFieldInterestHandle() As Integer
        Get
            Dim sCallStack As String = String.Empty

            Try
                FLFieldInterestHandle = mlFLFieldInterestHandle

            Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sCallStack)

                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)

            End Try

        End Get
        Set(ByVal lFLFieldInterestHandle As Integer)
            mlFLFieldInterestHandle = lFLFieldInterestHandle

        End Set
    End Property

    ''' <summary>
    ''' Counts the entries in mcolNotify. A notifier added twice through AddReference counts twice,
    ''' and Nothing entries count too, although HasUIReferences and ChartReferenceExists skip them.
    ''' Registrations in mcolNotifyTicks are not counted.
    ''' </summary>
    Public ReadOnly Property ReferenceCount() As Integer Implements IOTRTData.ReferenceCount
        Get
            Dim sCallStack As String = String.Empty
            Dim nNotifyCount As Integer

            Try
                nNotifyCount = mcolNotify.Count
                ReferenceCount = nNotifyCount

            Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sCallStack)

                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)

            End Try

        End Get
    End Property

    ''' <summary>
    ''' Returns mdFieldSharesOutstanding as stored, or 0 if a handled exception occurs.
    ''' </summary>
    Public ReadOnly Property SharesOutstanding() As Double
        Get
            Dim sCallStack As String = String.Empty

            Try
                Return mdFieldSharesOutstanding

            Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sCallStack)

                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)

            End Try
        End Get
    End Property
#End Region

#Region " Data "

    ''' <summary>
    ''' Returns True as soon as it finds a non-Nothing entry in the 1-based mcolNotify that is not
    ''' itself a CRTData, so registrations by other CRTData objects are not counted. There is no
    ''' handler, so exceptions reach the caller. Example: entries {Nothing, a CRTData, a chart}
    ''' return True at index 3.
    ''' </summary>
    Friend Function HasUIReferences() As Boolean
        Dim ii As Integer
        Dim oNotify As IOTDataNotify
        For ii = 1 To mcolNotify.Count()
            If mcolNotify.Item(ii) IsNot Nothing AndAlso Not TypeOf mcolNotify.Item(ii) Is CRTData Then
                oNotify = mcolNotify.Item(ii)
                Return True
            End If
        Next
        Return False
    End Function

    Public ReadOnly Property DataLoadDone() As Boolean Implements IOTRTData.DataLoadDone
        Get
            Dim sCallStack As String = String.Empty

            Try

                Dim bLoadIsPending As Boolean
                Dim ii As Integer
                ' A group or pair trader has no load state of its own here. It is done only when
                ' every child in mcolRTData is done, checked recursively, so an empty group counts
                ' as done.
                If mnSymbolType = enuSymbolType.MultiSymbol OrElse mbPairTrader Then

                    For Each oRTData As CRTData In mcolRTData.Values
                        If Not oRTData.DataLoadDone Then
                            DataLoadDone = False
                            Exit Property
                        End If
                    Next
                    DataLoadDone = True
                    Exit Property
                End If

                ' For a single symbol, any pending periodicity record makes the load pending, and
                ' Or visits every record. Example: with two records where the second is pending,
                ' bLoadIsPending becomes True and DataLoadDone returns False.
                bLoadIsPending = False
                For ii = 0 To mnPCCount - 1
                    bLoadIsPending = bLoadIsPending Or maryPCS(ii).DataLoadIsPending
                Next
                ' Outside chart-analysis mode, a zero Handle also counts as pending unless
                ' goDataServer.EOD is True. In chart-analysis mode only the periodicity records
                ' decide.
                bLoadIsPending = bLoadIsPending Or (goGlobals.Mode <> enuMode.ChartAnalysis AndAlso (Me.Handle = 0 And Not goDataServer.EOD))
                DataLoadDone = Not (bLoadIsPending)

            Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sCallStack)

                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)

            End Try

        End Get
    End Property

    Public ReadOnly Property DataLoadDonePC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean Implements IOTRTData.DataLoadDonePC
        Get
            Dim sCallStack As String = String.Empty
            Dim nPCRecord As Integer

            Try
                ' PCRecord turns the periodicity and compression into an index into maryPCS. A
                ' non-native source always reports done. Because VB's Or evaluates both sides,
                ' maryPCS(nPCRecord) is still read, so the index must be valid even then. Unlike
                ' the other PC properties, this one does not aggregate over group children.
                nPCRecord = PCRecord(nPeriodicity, nCompression)
                DataLoadDonePC = (Not mbNativeDataSource) Or (Not maryPCS(nPCRecord).DataLoadIsPending)

            Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sCallStack)

                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)

            End Try

        End Get
    End Property
    ''' <summary>
    ''' This property has no exception handler. A group recurses into every child. A single symbol
    ''' is up to date only when every maryPCS record has bDataSavedUpToDate set, and the loop stops
    ''' at the first record that does not. With zero records the result is True.
    ''' </summary>
    Private ReadOnly Property DataSavedUpToDate() As Boolean
        Get
            Dim ii As Integer

            If mnSymbolType = enuSymbolType.MultiSymbol OrElse mbPairTrader Then

                For Each oRTData As CRTData In mcolRTData.Values
                    If Not oRTData.DataSavedUpToDate Then
                        Return False

                    End If
                Next
                Return True
            End If

            DataSavedUpToDate = True
            For ii = 0 To mnPCCount - 1
                If Not maryPCS(ii).bDataSavedUpToDate Then
                    DataSavedUpToDate = False
                    Exit For
                End If
            Next

        End Get
    End Property
    Public ReadOnly Property InitialDataLoaded() As Boolean Implements IOTRTData.InitialDataLoaded
        Get
            Dim sCallStack As String = String.Empty
            Dim ii As Integer

            Try

                ' A group counts as initially loaded only when every child is, checked
                ' recursively. An empty group gives True.
                If mnSymbolType = enuSymbolType.MultiSymbol OrElse mbPairTrader Then

                    For Each oRTData As CRTData In mcolRTData.Values
                        If Not oRTData.InitialDataLoaded Then
                            InitialDataLoaded = False
                            Exit Property
                        End If
                    Next
                    InitialDataLoaded = True
                    Exit Property
                End If

                ' Starts at True and ANDs in each record, so zero records give True. Once the
                ' result is False, AndAlso stops reading further records' InitialDataLoaded.
                InitialDataLoaded = True
                For ii = 0 To mnPCCount - 1
                    InitialDataLoaded = InitialDataLoaded AndAlso maryPCS(ii).InitialDataLoaded
                Next

            Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sCallStack)

                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)

            End Try

        End Get
    End Property

    Public ReadOnly Property InitialDataLoadedPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean Implements IOTRTData.InitialDataLoadedPC
        Get
            Dim sCallStack As String = String.Empty
            Dim nPCRecord As Integer

            Try

                ' For the per-periodicity version, a group needs every child to have loaded this
                ' periodicity and compression. A single symbol reads only the one record that
                ' PCRecord selects.
                If mnSymbolType = enuSymbolType.MultiSymbol OrElse mbPairTrader Then

                    For Each oRTData As CRTData In mcolRTData.Values
                        If Not oRTData.InitialDataLoadedPC(nPeriodicity, nCompression) Then
                            InitialDataLoadedPC = False
                            Exit Property
                        End If
                    Next
                    InitialDataLoadedPC = True
                    Exit Property
                End If

                nPCRecord = PCRecord(nPeriodicity, nCompression)
                InitialDataLoadedPC = maryPCS(nPCRecord).InitialDataLoaded

            Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sCallStack)

                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)

            End Try

        End Get
    End Property

    Public ReadOnly Property DataOutdated() As Boolean Implements IOTRTData.DataOutdated
        Get
            Dim sCallStack As String = String.Empty
            Dim ii As Integer

            Try

                ' A group is outdated as soon as any child is outdated. An empty group is never
                ' outdated.
                If mnSymbolType = enuSymbolType.MultiSymbol OrElse mbPairTrader Then

                    For Each oRTData As CRTData In mcolRTData.Values
                        If oRTData.DataOutdated Then
                            DataOutdated = True
                            Exit Property
                        End If
                    Next
                    DataOutdated = False
                    Exit Property
                End If

                DataOutdated = False
                For ii = 0 To mnPCCount - 1
                    DataOutdated = DataOutdated Or maryPCS(ii).DataOutdated
                Next
                ' Unlike DataLoadDone, the zero-Handle clause applies in every mode, including
                ' chart analysis. So a single symbol with a zero Handle is outdated whenever
                ' goDataServer.EOD is False.
                DataOutdated = DataOutdated Or (Me.Handle = 0 And Not goDataServer.EOD)

            Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sCallStack)

                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)

            End Try

        End Get
    End Property

    Public ReadOnly Property DataOutdatedPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean Implements IOTRTData.DataOutdatedPC
        Get
            Dim sCallStack As String = String.Empty
            Dim nPCRecord As Integer

            Try

                ' A group is outdated for a periodicity when any child is. A single symbol
                ' combines its one selected record with the same zero-Handle clause used by
                ' DataOutdated.
                If mnSymbolType = enuSymbolType.MultiSymbol OrElse mbPairTrader Then

                    For Each oRTData As CRTData In mcolRTData.Values
                        If oRTData.DataOutdatedPC(nPeriodicity, nCompression) Then
                            DataOutdatedPC = True
                            Exit Property
                        End If
                    Next
                    DataOutdatedPC = False
                    Exit Property
                End If

                nPCRecord = PCRecord(nPeriodicity, nCompression)
                DataOutdatedPC = maryPCS(nPCRecord).DataOutdated Or _
                                    (Me.Handle = 0 And Not goDataServer.EOD)

            Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sCallStack)

                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)

            End Try

        End Get
    End Property


#End Region

#Region " Symbol "

    Public Property SymbolClass() As enuSymbolClass Implements IOTRTData.SymbolClass
        Get

            Return mnSymbolClass

        End Get
        Set(ByVal value As enuSymbolClass)
            ' The value is stored first and then masked. When goSecurity.AuthorizedGroupTrader3 is
            ' False, a value carrying the TradeFlow bit keeps all its other bits but loses
            ' TradeFlow, and the getter returns the masked value.
            mnSymbolClass = value

            If goSecurity.AuthorizedGroupTrader3 = False Then
                ' No trade flow symbols for old security level
                mnSymbolClass = mnSymbolClass And Not enuSymbolClass.TradeFlow
            End If
        End Set

    End Property
    Public Property RelativeSymbol() As String Implements IOTRTData.RelativeSymbol
        Get

            Return msRelativeSymbol

        End Get
        Set(ByVal val As String)
            msRelativeSymbol = val

        End Set
    End Property
#End Region

#Region " Data "

    ''' <summary>
    ''' Delegates to IOTRTData_SaveData and only adds the filtered logging handler around it.
    ''' </summary>
    Public Sub SaveData() Implements IOTRTData.SaveData

        Dim sCallStack As String = String.Empty


        Try

            IOTRTData_SaveData()

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sCallStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)

        End Try

    End Sub

    ''' <summary>
    ''' oNotify is always appended, even if it is Nothing or already present, so each call needs its
    ''' own matching FreeReference. The tick notifier is appended only when one is supplied.
    ''' </summary>
    Public Sub AddReference(ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks)

        Dim sCallStack As String = String.Empty

        Try

            mcolNotify.Add(oNotify)
            If Not oNotifyTicks Is Nothing Then
                mcolNotifyTicks.Add(oNotifyTicks)
            End If

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sCallStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)

        End Try

    End Sub

    Public Sub FreeReference(ByVal oDataUser As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks)

        Dim sCallStack As String = String.Empty
        Dim ii As Integer

        Try

            ' Removes only the first entry that is the same object (reference comparison with Is).
            ' Exit For is needed because the loop bound was fixed when the loop started. After
            ' Remove shifts later items down, continuing would index past the end.
            For ii = 1 To mcolNotify.Count
                If mcolNotify.Item(ii) Is oDataUser Then
                    mcolNotify.Remove(ii)
                    Exit For
                End If
            Next
            ' Removing the tick notifier does not depend on the first loop, so it is removed even
            ' when oDataUser was not found.
            If Not oNotifyTicks Is Nothing Then
                For ii = 1 To mcolNotifyTicks.Count
                    If mcolNotifyTicks.Item(ii) Is oNotifyTicks Then
                        mcolNotifyTicks.Remove(ii)
                        Exit For
                    End If
                Next
            End If

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sCallStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)

        End Try

    End Sub

    Public Function ChartReferenceExists() As Boolean

        Dim sCallStack As String = String.Empty
        Dim oNotify As IOTDataNotify

        Try

            ' Returns True for the first non-Nothing notifier whose IsChart is True. An empty
            ' collection gives False, and so does a handled exception, because the function then
            ' returns its default.
            For Each oNotify In mcolNotify
                If Not oNotify Is Nothing Then
                    If oNotify.IsChart Then
                        Return True
                    End If
                End If
            Next
            Return False

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sCallStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)

        End Try

    End Function

    Public Function DataRequestedPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean

        Dim sCallStack As String = String.Empty
        Dim ii As Integer

        Try

            ' Searches maryPCS linearly for an exact periodicity and compression match instead of
            ' calling PCRecord, so a pair that was never registered returns False rather than
            ' failing. Only the first match is used.
            DataRequestedPC = False
            For ii = 0 To mnPCCount - 1
                If nPeriodicity = maryPCS(ii).oPeriod.Periodicity And nCompression = maryPCS(ii).oPeriod.Compression Then
                    Return maryPCS(ii).bDataRequested
                End If
            Next

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sCallStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)

        End Try

    End Function

#End Region

#Region " Group Methods "
    ''' <summary>
    ''' Enabled is backed by mbEnabled. Only the getter is wrapped in the logging handler.
    ''' </summary>
    Public Property Enabled() As Boolean
        Get
            Dim sCallStack As String = String.Empty

            Try

                Return mbEnabled

            Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sCallStack)

                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)

            End Try

        End Get
        Set(ByVal bEnabled As Boolean)
            mbEnabled = bEnabled

        End Set
    End Property

#End Region

#Region " Symbol Group Methods "

    Public Sub AddSymbolToGroupVT(ByVal sSymbol As String, ByVal sBaseSymbol As String, ByVal sName As String, ByVal sCountry As String, ByVal sExchange As String, ByVal sGroup As String, ByVal nSymbolType As enuSymbolType)

        Dim sCallStack As String = String.Empty
        Dim sKey As String
        Try

            ' Gets a child from goDataServer through GetReferenceVT, passing Me, and tags it with
            ' sBaseSymbol before storing it.
            Dim oRTData As CRTData = goDataServer.GetReferenceVT(sSymbol, sName, sCountry, sExchange, sGroup, nSymbolType, False, False, Me)
            oRTData.BaseSymbol = sBaseSymbol
            ' The key comes from the returned object's properties, not from the arguments, so it
            ' matches the key that RemoveSymbolFromGroupVT builds from the same object. Because
            ' symbol, country, exchange and symbol type together form the key, the same symbol on
            ' two exchanges gives two children.
            sKey = CProcessUtils.Key(oRTData.Symbol, oRTData.Country, oRTData.Exchange, oRTData.SymbolType)
            mcolRTData.Add(sKey, oRTData)
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sCallStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)

        End Try

    End Sub

    Public Sub RemoveSymbolFromGroupVT(ByVal oRTData As CRTData)

        Dim sCallStack As String = String.Empty
        Dim sKey As String


        Try


            ' Removes the child only from this group's mcolRTData, and the ContainsKey check makes
            ' an absent symbol a no-op. This method does not call FreeReference on the child.
            sKey = CProcessUtils.Key(oRTData.Symbol, oRTData.Country, oRTData.Exchange, oRTData.SymbolType)
            If mcolRTData.ContainsKey(sKey) Then
                mcolRTData.Remove(sKey)
            End If
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sCallStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)

        End Try

    End Sub


    Public Sub AddSymbolToGroup(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

        Dim sCallStack As String = String.Empty

        Try

            ' This non-VT variant passes only symbol, country, exchange and type to GetReference
            ' and sets no base symbol. The key is built from the returned object, the same way as
            ' in the VT variant.
            Dim oRTData As CRTData = goDataServer.GetReference(sSymbol, sCountry, sExchange, nSymbolType, Me)
            Dim sKey As String = CProcessUtils.Key(oRTData.Symbol, oRTData.Country, oRTData.Exchange, oRTData.SymbolType)
            mcolRTData.Add(sKey, oRTData)


        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sCallStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)

        End Try

    End Sub


    Public Sub AddSymbolToPairTrader(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal fWeight As Single)

        Dim sCallStack As String = String.Empty
        Dim sKey As String

        Try

            ' Works like AddSymbolToGroup but stores fWeight on the child before adding it.
            ' Because mbPairTrader sends the status properties above into the mcolRTData branch,
            ' these weighted children decide the pair trader's load, saved and outdated state.
            Dim oRTData As CRTData = goDataServer.GetReference(sSymbol, sCountry, sExchange, nSymbolType, Me)
            sKey = CProcessUtils.Key(oRTData.Symbol, oRTData.Country, oRTData.Exchange, oRTData.SymbolType)
            oRTData.Weight = fWeight
            mcolRTData.Add(sKey, oRTData)

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sCallStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)

        End Try

    End Sub

#End Region


End Class
