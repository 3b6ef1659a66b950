<ComClass(CDPMgr.ClassId, CDPMgr.InterfaceId)> _
Public Class CDPMgr
    Implements VTBase80.IOTDPMgr

    '------------------------------------------------------------------------------------------------
    'Use this when the nType value is enuDPConfirmation_SymbolQuery. This will let you ask the user
    'what symbol/country/exchange combination
    'You want to use. We will return the ones we are to use in sSymbol, sCountry and sExchange.
    'NOTE: The DP Symbol Panel on the Confirm tab will default to the nDPSymbolType given to us,
    'so set it to what you normally deal with.  If you use this with a non-DP, set it to
    '		enuSymbolType_SECURITY and tell the TO user to go to the Confirm tab and set the proper
    '		symbol type
    '------------------------------------------------------------------------------------------------
    '     sDPSymbol(In) - selected symbol
    '     sDPCountry(In) - selected country
    '     sDPExchange(In) - selected exchange
    '     nDPSymbolType(In) - selected security type
    '     sSymbol(Out) - symbol to be used
    '     sCountry(Out) - country to be used
    '     sExchange(Out) - exchange to be used
    '     nSymbolType(Out) - symbol type to be used
    '     <No return Value>
    '------------------------------------------------------------------------------------------------
    Private Sub GetConfirmingSymbolOT(ByVal nType As VTBase80.enuDPConfirmation,
                                      ByVal sDPSymbol As String,
                                      ByVal sDPCountry As String,
                                      ByVal sDPExchange As String,
                                      ByVal nDPSymbolType As VTBase80.enuSymbolType,
                                      ByRef sSymbol As String,
                                      ByRef sCountry As String,
                                      ByRef sExchange As String,
                                      ByRef nSymbolType As VTBase80.enuSymbolType) Implements VTBase80.IOTDPMgr.GetConfirmingSymbolOT
    End Sub

    '-----------------------------------------
    'This member returns an IOTDP for the specified security. You must set all members in tDPSymbol to "" prior to
    'passing it here.  These are then populated with what we should be asking for.  If these are not found, we
    'attempt to resolve the symbol, resolving $INDEX qualifiers and such.  Replace the IItem with your virtual
    'if applicable. NOTE: CALLER IS RESPONSIBLE FOR CALLING Dispose on this reference.  If this is for a 
    'virtual or dynamic symbol, caller also responsible for freeing the reference on the VirtualHolder
    Private Function GetDPEx(ByVal sSymbol As String,
                                  ByVal sCountry As String,
                                  ByVal sExchange As String,
                                  ByVal nSymbolType As VTBase80.enuSymbolType,
                                  ByRef tDPSymbol As VTBase80.tSymbol,
                                  ByVal nPeriodicity As VTBase80.enuPeriodicity,
                                  ByVal nCompression As Short,
                                  ByVal bUselDP As Boolean) As VTBase80.IOTDP Implements VTBase80.IOTDPMgr.GetDPEx
        ' GetDPEx never keeps the data reference. It is GetDPExEx with bKeepReference fixed to
        ' False.
        Return IOTDPMgr_GetDPExEx(sSymbol, sCountry, sExchange, nSymbolType, tDPSymbol, nPeriodicity, nCompression, bUselDP, False)
    End Function

    Private Function IOTDPMgr_GetDPExEx(ByVal sSymbol As String,
                                        ByVal sCountry As String,
                                        ByVal sExchange As String,
                                        ByVal nSymbolType As VTBase80.enuSymbolType,
                                        ByRef tDPSymbol As VTBase80.tSymbol,
                                        ByVal nPeriodicity As VTBase80.enuPeriodicity,
                                        ByVal nCompression As Short,
                                        ByVal bUselDP As Boolean,
                                        ByVal bKeepReference As Boolean) As VTBase80.IOTDP Implements VTBase80.IOTDPMgr.GetDPExEx
        ' Nothing is passed for oData because this interface gives the caller no way to receive
        ' the data object.
        Return GetDP(sSymbol, sCountry, sExchange, nSymbolType, tDPSymbol, nPeriodicity, nCompression, bUselDP, bKeepReference, Nothing)
    End Function

    Private Function GetDataReference(ByVal sSymbol As String,
                                      ByVal sCountry As String,
                                      ByVal sExchange As String,
                                      ByVal nSymbolType As VTBase80.enuSymbolType,
                                      ByRef tDPSymbol As VTBase80.tSymbol,
                                      ByVal nPeriodicity As VTBase80.enuPeriodicity,
                                      ByVal nCompression As Short,
                                      ByVal bUselDP As Boolean,
                                      ByRef oData As VTBase80.IOTRTData) As VTBase80.IOTDP Implements VTBase80.IOTDPMgr.GetDataReference
        Dim oRet As VTBase80.IOTDP
        ' oTmp is declared as CRTData because GetDP requires that type. It stays Nothing when
        ' GetDP returns early from a failed lookup or resolution, and in that case oData comes
        ' back as Nothing.
        Dim oTmp As CRTData = Nothing

        ' bKeepReference is True here, so the data-server reference stays with the caller, who
        ' frees it through FreeDataReference.
        oRet = GetDP(sSymbol, sCountry, sExchange, nSymbolType, tDPSymbol, nPeriodicity, nCompression, bUselDP, True, oTmp)
        If oTmp Is Nothing Then
            oData = Nothing
        Else
            oData = oTmp
        End If
        Return oRet

    End Function

    Private Sub FreeDataReference(ByVal oRTData As VTBase80.IOTRTData) Implements VTBase80.IOTDPMgr.FreeDataReference
        ' The second argument to FreeReference is always Nothing here.
        goDataServer.FreeReference(oRTData, Nothing)

    End Sub

    '---------------------------------------------------------------------------------------
    'Returns an instance of CSymbol
    'ASSUMES CALLER WILL CALL DISPOSE.
    '---------------------------------------------------------------------------------------
    Private Function GetSymbolObject(ByVal oDP As VTBase80.IOTDP) As VTBase80.INSSymbol Implements VTBase80.IOTDPMgr.GetSymbolObject
        Dim oRet As VTBase80.INSSymbol

        oRet = New CSymbol
        ' The symbol object is built from the DP's own symbol, country, exchange and type. The
        ' caller owns it and must call Dispose.
        oRet.Initialize(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
        GetSymbolObject = oRet

    End Function

    Private Function GetTradePeriod(ByVal sSymbol As String,
                               ByVal sCountry As String,
                               ByVal sExchange As String,
                                ByVal nPeriodicity As VTBase80.enuPeriodicity,
                                  ByVal nCompression As Short) As VTBase80.INSTradePeriodPC Implements VTBase80.IOTDPMgr.GetTradePeriod

        '---------------------------------------------------------------------------------------
        'Use the TradePeriod manager to grab a reference. The Symbol sent
        'in is the Symbol, Country & Exchange string
        '---------------------------------------------------------------------------------------
        Return VTUtility80.goTradePeriodMgr.GetReference(sSymbol, sCountry, sExchange, nPeriodicity, nCompression)

    End Function

    '-----------------------------------------
    'Creation of a Dynamic symbols uses the same code as a DP
    'It will use what ever the VP is set as. Replace the IItem with your virtual
    'if applicable. Caller calls dispose when done
    Private Function CreateDP(ByVal sSymbol As String, ByVal sCountry As String,
                                  ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType, ByVal oPeriod As VTBase80.IPeriod) As VTBase80.IOTDP _
        Implements VTBase80.IOTDPMgr.CreateDP

        '-------------------------------------------------------------------------------------
        'Note the anomoly here being that CDP now houses a CVirtualPeriod. It is for this reason
        'that the CDP is created and we just stick the vp on the CDP
        'Now that this is a base object instead of a collection, if any post prcoessing is done
        'to it, we do it when we stick it into the collection, for example.  No post processing
        'is deemed necessary for a CDP, so make sure you do what is needed if you change that.
        '-------------------------------------------------------------------------------------
        Dim nTickSize As Double
        Dim oCOTData As VTBase80.IOTCOTCommodityData
        Dim oDP As VTBase80.IOTDP
        Dim oSD As VTBase80.IOTSeasonalityData
        Dim oSymbol As VTBase80.INSSymbol = Nothing
        Dim oTradePeriod As VTBase80.INSTradePeriodPC

        ' Only futures, continuous futures, NOptions and FX spot read a tick size. For every other
        ' type, nTickSize stays 0 when passed to the DP.
        If nSymbolType = VTBase80.enuSymbolType.enuSymbol_Futures Or
            nSymbolType = VTBase80.enuSymbolType.enuSymbol_FuturesContinuous Or
            nSymbolType = VTBase80.enuSymbolType.enuSymbol_NOptions Or nSymbolType = VTBase80.enuSymbolType.enuSymbol_FXSpot Then
            'Get the object
            oSymbol = New CSymbol
            oSymbol.Initialize(sSymbol, sCountry, sExchange, nSymbolType)
            nTickSize = oSymbol.TickSize
        End If

        ' COT and seasonality data are looked up by commodity for the two futures types only.
        ' oSymbol is always set at this point, because both types are also in the condition above.
        If nSymbolType = VTBase80.enuSymbolType.enuSymbol_Futures Or
            nSymbolType = VTBase80.enuSymbolType.enuSymbol_FuturesContinuous Then
            'Now we need the Commodity for any COT data
            oCOTData = goCOTData.Item(oSymbol.Commodity)
            'We may be plotting Seasonality for this symbol lets get it
            oSD = goSeasonality.Item(oSymbol.Commodity)
        Else
            oCOTData = Nothing
            oSD = Nothing
        End If
        ' The symbol is disposed once its tick size and commodity have been read. It is not handed
        ' to the DP.
        If Not (oSymbol Is Nothing) Then oSymbol.Dispose()

        oDP = New VTVotingEngine80.CDP

        'Grab the Trade Period from the manager 
        'With this logic, I don't go through the items collection and check if the VP is what the TP was requested for
        'since I now dictate that all VPs in a ALL item collection will be who they say they are.
        oTradePeriod = VTUtility80.goTradePeriodMgr.GetReference(sSymbol, sCountry, sExchange, oPeriod.BasePeriodicity, oPeriod.BaseCompression)

        'Now create the object and stick the VP on it
        oDP.Initialize(sSymbol, sCountry, sExchange, nSymbolType, nTickSize,
                        oPeriod, oTradePeriod, Me, oCOTData, oSD)

        CreateDP = oDP

    End Function

    Private Function InList(ByVal sListName As String, ByVal sSymbol As String, ByVal sCountry As String,
                                                                      ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType) As Boolean Implements VTBase80.IOTDPMgr.InList
        Dim bInList As Boolean = False

        ' Only the list name "VTFocusList" (case-insensitive) is checked. Any other name returns
        ' False. The group name written into sTempMessage is discarded.
        If StrComp(sListName, "VTFocusList", CompareMethod.Text) = 0 Then
            Dim sTempMessage As String = ""
            bInList = goDataServer.IsSymbolInList(sSymbol, sCountry, sExchange, nSymbolType, sTempMessage)
        End If

        Return bInList

    End Function

    '-------------------------------------------------------------------------------------------------
    '***This function must NOT be removed, as it is used by VT code. Once we get rid of it there,
    'it can be obsoleted and then removed here. 
    '-------------------------------------------------------------------------------------------------
    'This function will resolve a $INDEX type symbol.  The incoming symbol is checked to see
    'it's a $INDEX, if it is, then FASTER is used to turn the $INDEX into a real symbol, country, and
    'exchange.
    '-------------------------------------------------------------------------------------------------
    '     tSymbolToResolve - the symbol to resolve.  We might return the same thing in it, if it
    '               is not a $INDEX or if FASTER can't figure it out.  This parameter may be changed.
    '     tRefSymbol - a reference symbol for FASTER to use in resolving dynamic symbols
    '          (such as CASH or DOLLAR).  The sSymbol part = the user defined Commodity, and
    '          tRefSymbol.sCountry and tRefSymbol.sExchange are the country and exchange
    '          instances of this symbol.  May not be nothing.  This parameter may be changed.
    '     tSymbolResolved - if the symbol was resolved, the resolved (new) symbol is in here,
    '          Otherwise this param is undefined.
    'Returns:
    '     True - successful call and good result.  tSingleSymbol contains a real symbol that
    '          can be used for getting data.
    '     False - could not resolve the symbol.  Either the symbol does not meet the syntax
    '          ($INDEX.n, where n = 0+) or FASTER could not figure it out.
    '-------------------------------------------------------------------------------------------------
    Private Function ResolveSymbol(ByRef tSymbolToResolve As VTBase80.tSymbol,
                                  ByRef tRefSymbol As VTBase80.tSymbol,
                                  ByRef tSymbolResolved As VTBase80.tSymbol) As Boolean Implements VTBase80.IOTDPMgr.ResolveSymbol

        ' tRefSymbol and tSymbolResolved are passed ByRef to the callback, so either may be
        ' changed on return.
        Return VTUtility80.goOTProcessCallback.ResolveSymbolEx(tSymbolToResolve.sSymbol, tSymbolToResolve.sCountry, tSymbolToResolve.sExchange, tSymbolToResolve.nSymbolType, tRefSymbol, tSymbolResolved)

    End Function

    '------------------------------------------------------------------------------------------------------
    'This function employs CSymbolList.GetSymbolsUsedInVb60 (which includes symbols referenced in lists by
    '   AT or CREF (including CREF in user commodities), and their DataProviderAlias symbols also).
    '   Returns True if the symbol/country/exchange/nSymbolType combination is found in the requested list,
    '   or False if not or Omni or the list is not installed.
    '   sCountry and sExchange may be passed as "" (empty string), meaning 'don't care.'
    '   nSymbolType may be passed as -1 meaning 'don't care.'
    'If the requested list does not exist, or the combination is not found in the list, or the
    '   list is just not installed, this function returns False.
    '------------------------------------------------------------------------------------------------
    Public Function SymbolExistsInScanList(ByVal sListName As String, ByVal sSymbol As String, ByVal sCountry As String, _
                                           ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType) _
        As Boolean

        Dim oSymbolList As GalteRix.CSymbolList
        Dim bReturnValue As Boolean, bError As Boolean
        Dim aSymbols() As VTBase80.tSymbol, nSymbolsUsedCtr As Integer
        Dim nSymbolCtr As Integer
        Dim sMessage As String = String.Empty

        Try
            ' When Omni scans are not installed, the result is False without any list being read.
            If goOmniScans.IsInstalled = False Then GoTo EXIT_FUNCTION 'If Omni not installed, we're outta here!

            'Find the list name that was passed in
            Dim oLists As GalteRix.CSymbolListCollection = goOmniScans.GetListsReferences(False)  'We don't have to make a deep copy here.
            ' The first list whose name matches case-insensitively is used. Later lists with the
            ' same name are never searched.
            For nSymbolCtr = 0 To oLists.Count - 1
                If StrComp(oLists(nSymbolCtr).ListName, sListName, CompareMethod.Text) = 0 Then
                    oSymbolList = oLists(nSymbolCtr)
                    Exit For
                End If
            Next

            'If oSymbolList was not set (list was not found),
            'then get outta here!
            If oSymbolList Is Nothing Then GoTo EXIT_FUNCTION

            'Get all the symbols used in the scan list
            bError = oSymbolList.GetSymbolsUsedInVb60(aSymbols, nSymbolsUsedCtr)  'This includes CREF and DataProviderAlias symbols

            'Search for a match!
            For nSymbolCtr = 0 To nSymbolsUsedCtr - 1

                ' All text compares are case-insensitive. An empty sCountry or sExchange, or
                ' nSymbolType of -1, matches any value. For example, ("IBM", "", "", -1) matches
                ' IBM on any country, exchange and type.
                If StrComp(aSymbols(nSymbolCtr).sSymbol, sSymbol, CompareMethod.Text) = 0 And (StrComp(aSymbols(nSymbolCtr).sCountry, sCountry, CompareMethod.Text) = 0 Or Len(sCountry) = 0) And (StrComp(aSymbols(nSymbolCtr).sExchange, sExchange, CompareMethod.Text) = 0 Or Len(sExchange) = 0) And (aSymbols(nSymbolCtr).nSymbolType = nSymbolType Or nSymbolType = -1) Then
                    bReturnValue = True
                    GoTo EXIT_FUNCTION
                End If

            Next nSymbolCtr
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sMessage)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMessage, False)
        End Try

EXIT_FUNCTION:
        Return bReturnValue

    End Function

    '-----------------------------------------------------------------------------
    'Holds the symbol (sSymbol.sCountry.sExchange) that is plotting in the group specified
    'in sCurrentPlottingGroup.  This is used during plotting/scanning.  If the plotting 
    '	is being done in a scan list, then sCurrentplottingSymbol is set to nothing (since 
    '	many symbols can plot in the group - hence no need to track)
    '
    'This variable is in this module because the scan list coloring code was being changed to use a dummy group when calculating Scans, GridScans, MatrixScans, and basically
    '	anything that goes in a formula.  This change would result in the VTUtility80 DataGrid and/or any NSData in commodity groups (and not just plotting and not just those in SC_PLOT_GP) to
    '	be forced to color (due to a change in ObjContainer.CRTData.Load, and new RTD delay object manager in VTUtility80).  In order to affect the color coding only for those objects
    '	that really were intended to be recolored only when the scan is run and not for objects with data from the dummy group to get colored we use this variable to tell who's plotting and who's
    '	not.  This change needed to be put in ASAP to fix a break in a release because if 2 people are watching a stock that's much open change and a third is watching a chart with the former 2's
    '	grid/chart in it, then the grid/chart will show three open change values instead of the 2 that the grid/chart have in them since they don't plot in the 3rd's chart.
    Public Shared Property CurrentPlottingGroup() As String
        Get
            Dim sMessage As String = String.Empty
            Try
                ' The value is read from a shared field, so every CDPMgr instance sees the same
                ' group. The setter stores it without any check.
                CurrentPlottingGroup = msCurrentPlottingGroup
            Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sMessage)
                VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMessage, False)
            End Try
        End Get
        Set(ByVal vNewValue As String)
            msCurrentPlottingGroup = vNewValue
        End Set
    End Property
    ''' <summary>
    ''' This is paired with CurrentPlottingGroup. GetDP uses the group only when this symbol matches
    ''' the requested $UserGroup symbol.
    ''' </summary>
    Public Shared Property CurrentPlottingSymbol() As String
        Get
            Dim sMessage As String = String.Empty
            Try
                CurrentPlottingSymbol = msCurrentplottingSymbol
            Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sMessage)
                VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMessage, False)
            End Try
        End Get
        Set(ByVal vNewValue As String)
            msCurrentplottingSymbol = vNewValue
        End Set
    End Property
    '----------------------------------------------------------------------------
    Private Function GetDP(ByVal sSymbol As String,
                                  ByVal sCountry As String,
                                  ByVal sExchange As String,
                                  ByVal nSymbolType As VTBase80.enuSymbolType,
                                  ByRef tDPSymbol As VTBase80.tSymbol,
                                  ByVal nPeriodicity As VTBase80.enuPeriodicity,
                                  ByVal nCompression As Short,
                                  ByVal bUselDP As Boolean,
                                  ByVal bKeepReference As Boolean,
                                  ByRef oData As CRTData) As VTBase80.IOTDP


        Dim tSymbolResolved As VTBase80.tSymbol
        Dim sMessage As String
        Dim sGroupName As String

        ' With bUselDP set, the symbol goes straight to the data server. There is no list check,
        ' no $UserGroup handling and no symbol resolution. The DP is read from oData before the
        ' reference is freed, and oData keeps its value after the free.
        If bUselDP Then
            oData = goDataServer.GetReference(sSymbol, sCountry, sExchange, nSymbolType)
            GetDP = oData.DPObject(nPeriodicity, nCompression)
            If bKeepReference = False Then
                goDataServer.FreeReferenceEx(oData)
            End If
        Else
            ' The list check takes the exchange from tDPSymbol.sExchange, not sExchange. When the
            ' symbol is found, sGroupName is filled here and becomes the group passed to
            ' GetReferenceVT below.
            If goDataServer.IsSymbolInList(sSymbol, sCountry, tDPSymbol.sExchange, nSymbolType, sGroupName) = False Then
                ' For $UserGroup, tDPSymbol.sSymbol is tried first as a group name. Only if no
                ' such group exists is it looked up as a symbol inside some group.
                If StrComp(sSymbol, "$UserGroup", CompareMethod.Text) = 0 Then
                    If VTUtility80.goWorld.GroupExists(tDPSymbol.sSymbol) Then
                        oData = VTUtility80.goWorld.GetRTDataGroup(tDPSymbol.sSymbol)
                    Else
                        'They could have passed $UserGroup/$IndexGrp.DJII/<blah>
                        If VTUtility80.goWorld.FindSymbolEx(tDPSymbol.sSymbol, sSymbol, sMessage, sCountry, sExchange, sGroupName, nSymbolType) Then
                            'Try to use the group from CurrentPlottingGroup and from the symbol from CurrentplottingSymbol
                            If Len(msCurrentplottingSymbol) > 0 And msCurrentplottingSymbol = tDPSymbol.sSymbol And Len(msCurrentPlottingGroup) > 0 Then
                                oData = VTUtility80.goWorld.GetRTDataGroup(msCurrentPlottingGroup)
                            Else
                                oData = VTUtility80.goWorld.GetRTDataGroup(sGroupName)
                            End If
                        Else
                            ' Nothing is returned when the $UserGroup symbol cannot be found.
                            ' oData is left as it came in, so callers must test the result before
                            ' using it.
                            GetDP = Nothing
                            Exit Function
                        End If
                    End If
                Else
                    ' A symbol that is not in a list is passed to ResolveSymbolEx together with
                    ' tDPSymbol as the reference symbol. If it cannot be resolved, Nothing is
                    ' returned and no data reference is taken.
                    If Not VTUtility80.goOTProcessCallback.ResolveSymbolEx(sSymbol, sCountry, sExchange, nSymbolType, tDPSymbol, tSymbolResolved) Then
                        GetDP = Nothing
                        Exit Function
                    End If
                    ' A resolved symbol is always requested under the "_DummyGp" group name, never
                    ' under a plotting group.
                    sGroupName = "_DummyGp"
                    ' With bKeepReference True, the reference from KeepGetReference stays with the
                    ' caller, who must free it. Otherwise GetReferenceVT is used, and that
                    ' reference is freed before this function returns.
                    If bKeepReference Then
                        oData = goDataServer.KeepGetReference(tSymbolResolved.sSymbol, tSymbolResolved.sCountry, tSymbolResolved.sExchange, tSymbolResolved.nSymbolType)
                    Else
                        oData = goDataServer.GetReferenceVT(tSymbolResolved.sSymbol, "", tSymbolResolved.sCountry, tSymbolResolved.sExchange, sGroupName, tSymbolResolved.nSymbolType)
                    End If
                End If
            Else
                If bKeepReference Then
                    oData = goDataServer.KeepGetReference(sSymbol, sCountry, tDPSymbol.sExchange, nSymbolType)
                Else
                    oData = goDataServer.GetReferenceVT(sSymbol, "", sCountry, tDPSymbol.sExchange, sGroupName, nSymbolType)
                End If
            End If

            ' A missing DP or one with zero records triggers LoadData. If no data source is set,
            ' the default source is set first. If the DP still has zero records after loading,
            ' intraday data is requested for this periodicity and compression, so the DP returned
            ' may still be empty.
            GetDP = oData.DPObject(nPeriodicity, nCompression)
            If GetDP Is Nothing OrElse GetDP.NumRec = 0 Then
                If oData.DataSource Is Nothing OrElse oData.DataSource = String.Empty Then
                    oData.SetDataSource(VTUtility80.goOTProcessCallback.GetDefaultDataSource(), "")
                End If
                oData.LoadData()
                GetDP = oData.DPObject(nPeriodicity, nCompression)
                If GetDP IsNot Nothing AndAlso GetDP.NumRec = 0 Then
                    oData.RequestIntradayDataByPC(nPeriodicity, nCompression)
                End If
            End If

            GetDP = oData.DPObject(nPeriodicity, nCompression)
            ' Without a kept reference, the result of Copy is taken before FreeReferenceEx runs,
            ' so the caller never receives the DP object owned by the freed data. With a kept
            ' reference, the live DP is returned.
            If bKeepReference = False Then
                'Return a copy and free reference
                If GetDP IsNot Nothing Then GetDP = GetDP.Copy
                goDataServer.FreeReferenceEx(oData)
            Else
                GetDP = oData.DPObject(nPeriodicity, nCompression)
            End If
        End If

    End Function

#Region " COM GUIDs "
    ' These  GUIDs provide the COM identity for this class
    ' and its COM interfaces. If you change them, existing
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "449B6D42-2907-4E6E-B40E-BC3E1C8413B2"
    Public Const InterfaceId As String = "38623C99-840B-4C93-87BC-D723C0A8EE5F"
#End Region

    '========================================================================================
    'These are needed to pass system level property values.
    '========================================================================================
    Private Shared msCurrentPlottingGroup As String
    ''' <summary>
    ''' Both fields are Shared and are read directly by GetDP. A value set for one plot remains in
    ''' effect for later calls until it is changed.
    ''' </summary>
    Private Shared msCurrentplottingSymbol As String

End Class
