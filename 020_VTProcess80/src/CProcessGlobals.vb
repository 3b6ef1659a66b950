' Exposes process-wide globals held in VTUtility80.modUtilityMain and VTProcess80.modMain as
' properties of a COM-registered class, so COM clients can read and replace the same shared
' objects that module code uses. Each property forwards to one module field and keeps no copy of
' its own, so a change made here is seen at once by all code that reads that module field, and the
' other way round. Each getter reads inside a Try whose When filter is FilterNativeException, and
' the native text it gathers is appended to the logged stack trace. Setters assign straight
' through, with two exceptions: goProfile also sets goWorld, and goDataSymbolObject disposes the
' object it replaces.
Option Strict Off
Option Explicit On
Imports VTUtility80
Imports VTBase80
Imports GalteRix
Imports VTVotingEngine80
Imports VTGraphs80
Imports VTIndicators80
Imports VTExchangeMgr80

''' <summary>
''' The first GUID is the COM class ID and the second is the interface ID. COM clients bind to these
''' values, so they must stay the same while the members keep their order and signatures.
''' </summary>
<ComClass("4205248D-9258-4A8D-8CD1-CD5C802DA292", "14ABDCEF-B193-4DD1-94B2-778F8690DFE6")> Public Class CProcessGlobals
	
	
    ''' <summary>
    ''' The getter returns the shared profile from VTUtility80.modUtilityMain. The setter stores the
    ''' value as both the profile and the world.
    ''' </summary>
    <System.Obsolete("Please use goProfile directly.")> _
	Public Property goProfile() As VTUtility80.CProfile
		
		Get
			' sNativeInfo starts empty and is handed to the exception filter. Whatever it holds
			' when LogError runs is appended under the NATIVE EXCEPTION heading. The same pattern
			' is repeated in every getter below.
			Dim sNativeInfo As String = String.Empty
			Try
				' The result is set by assigning to the property name. If the read throws and the
				' filter accepts the exception, no result is assigned, so the getter returns
				' Nothing once LogError returns.
				goProfile = VTUtility80.modUtilityMain.goProfile
			Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
				' Err.Number and Err.Description are filled from ex by the Catch, so the log gets
				' both the VB error fields and the managed stack.
				VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
			
		End Get
		Set(ByVal Value As VTUtility80.CProfile)
			VTUtility80.modUtilityMain.goProfile = Value
            ' The same object becomes the world as well, so both globals point at one instance.
            ' Setting goWorld later through its own property replaces only the world and leaves
            ' goProfile as it was.
            VTUtility80.modUtilityMain.goWorld = Value
        End Set
		
	End Property
	
    <System.Obsolete("Please use goWorld directly.")> _
	Public Property goWorld() As VTBase80.IWorld
		
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				goWorld = VTUtility80.modUtilityMain.goWorld
			Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
				VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
			
		End Get
		Set(ByVal Value As VTBase80.IWorld)
			' Only the world is replaced here; goProfile keeps whatever it held.
			VTUtility80.modUtilityMain.goWorld = Value
			
		End Set
		
	End Property
	
    <System.Obsolete("Please use goWorld directly.")> _
	Public Property goTransform() As CTransform
		
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				' goTransform and goUserInterface live in VTProcess80.modMain, not in the utility
				' module that holds the profile and world.
				goTransform = VTProcess80.modMain.goTransform
			Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
				VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
			
		End Get
		Set(ByVal Value As CTransform)
			VTProcess80.modMain.goTransform = Value
			
		End Set
		
	End Property
	
    <System.Obsolete("Please use goWorld directly.")> _
	Public Property goUserInterface() As IVTUserInterface
		
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				goUserInterface = VTProcess80.modMain.goUserInterface
			Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
				VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
			
		End Get
		Set(ByVal Value As IVTUserInterface)
			VTProcess80.modMain.goUserInterface = Value
			
		End Set
		
	End Property
	
    <System.Obsolete("Please use goProfileIni directly.")> _
	Public Property goProfileIni() As INSINI
		
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				goProfileIni = VTUtility80.modUtilityMain.goProfileIni
			Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
				VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
			
		End Get
		Set(ByVal Value As INSINI)
			VTUtility80.modUtilityMain.goProfileIni = Value
			
		End Set
		
	End Property
	
    <System.Obsolete("Please use goVote directly")> _
	Public Property goVote() As CStrategyBlockBase
		
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				goVote = VTUtility80.modUtilityMain.goVote
			Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
				VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
			
		End Get
		Set(ByVal Value As CStrategyBlockBase)
            VTUtility80.modUtilityMain.goVote = Value
			
		End Set
		
	End Property
	
    <System.Obsolete("Please use goTradePeriodMgr directly")> _
    Public Property goTradePeriodMgr() As CTradePeriodMgr

        Get
            Dim sNativeInfo As String = String.Empty
            Try
                goTradePeriodMgr = VTUtility80.modUtilityMain.goTradePeriodMgr
            Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
        Set(ByVal Value As CTradePeriodMgr)
            VTUtility80.modUtilityMain.goTradePeriodMgr = Value

        End Set

    End Property
	
    <System.Obsolete("Please use goOmniScans directly.")> _
	Public Property goOmniScans() As COmniScans
		
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				goOmniScans = VTProcess80.modMain.goOmniScans
			Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
				VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
			
		End Get
		Set(ByVal Value As COmniScans)
			VTProcess80.modMain.goOmniScans = Value
			
		End Set
		
	End Property
	
    <System.Obsolete("Please use goOTProcessCallback directly.")> _
	Public Property OTProcessCallback() As VTBase80.IOTProcessCallback
		
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				' The public name is OTProcessCallback, while the backing field is
				' goOTProcessCallback in VTUtility80.modUtilityMain. COM clients must use the
				' property name.
				OTProcessCallback = VTUtility80.modUtilityMain.goOTProcessCallback
			Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
				VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
			
		End Get
		Set(ByVal Value As VTBase80.IOTProcessCallback)
            VTUtility80.modUtilityMain.goOTProcessCallback = Value
			
		End Set
		
	End Property
	
    <System.Obsolete("Please use goDataSymbolObjectOTProcessCallback directly.")> _
	Public Property goDataSymbolObject() As CSymbol
		
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				goDataSymbolObject = VTProcess80.modMain.goDataSymbolObject
			Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
				VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
			
		End Get
		Set(ByVal Value As CSymbol)
			' The current symbol object is disposed before it is overwritten. Assigning Nothing
			' therefore disposes and clears it. Assigning the object already held disposes it and
			' then stores it again, so callers must pass a fresh object. This setter has no Try,
			' so if Dispose throws, the exception reaches the caller and the field is not
			' replaced.
			If Not (VTProcess80.modMain.goDataSymbolObject Is Nothing) Then
				VTProcess80.modMain.goDataSymbolObject.Dispose()
			End If
			VTProcess80.modMain.goDataSymbolObject = Value
			
		End Set
		
	End Property
	
    <System.Obsolete("Please use goDataServer directly.")> _
	Public Property goDataServer() As CDataServer
		
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				goDataServer = VTProcess80.modMain.goDataServer
			Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
				VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
			
		End Get
		Set(ByVal Value As CDataServer)
			VTProcess80.modMain.goDataServer = Value
			
		End Set
		
	End Property
	
    <System.Obsolete("Please use goAnalyzeServer directly.")> _
	Public Property goAnalyzeServer() As CAnalyzeServer
		
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				goAnalyzeServer = VTProcess80.modMain.goAnalyzeServer
			Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
				VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
			
		End Get
		Set(ByVal Value As CAnalyzeServer)
			VTProcess80.modMain.goAnalyzeServer = Value
			
		End Set
		
	End Property
	
    <System.Obsolete("Please use goGraphicalObjects directly.")> _
	Public Property goGraphicalObjects() As CGraphicalObjects
		
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				goGraphicalObjects = VTProcess80.modMain.goGraphicalObjects
			Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
				VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
			
		End Get
		Set(ByVal Value As CGraphicalObjects)
			VTProcess80.modMain.goGraphicalObjects = Value
			
		End Set
		
	End Property
	
    <System.Obsolete("Please use goSymbolMgr directly.")> _
	Public Property goSymbolMgr() As CSymbolMgr
		
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				goSymbolMgr = VTProcess80.modMain.goSymbolMgr
			Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
				VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
			
		End Get
		Set(ByVal Value As CSymbolMgr)
			VTProcess80.modMain.goSymbolMgr = Value
		End Set
	End Property
	
    <System.Obsolete("Please use gbTraceData directly.")> _
	Public Property TraceData() As Boolean
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				' If the read is caught and logged, no value is assigned, so the property returns
				' False.
				TraceData = VTProcess80.modMain.gbTraceData
			Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
				VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
		Set(ByVal Value As Boolean)
			VTProcess80.modMain.gbTraceData = Value
		End Set
	End Property
	
    ''' <summary>
    ''' Read-only, because CProcessLib.Init creates this object and CProcessLib.Dispose disposes it
    ''' and sets it back to Nothing.
    ''' </summary>
    <System.Obsolete("Please use goCOTData directly.")> _
	Public ReadOnly Property COTData() As CCOTData
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				COTData = VTProcess80.modMain.goCOTData
			Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
				VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
	End Property
	
    ''' <summary>
    ''' Like COTData, this is created by CProcessLib.Init and cleared by CProcessLib.Dispose, so
    ''' clients can only read it here.
    ''' </summary>
    <System.Obsolete("Please use goSeasonality directly.")> _
	Public ReadOnly Property Seasonality() As CSeasonality
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				Seasonality = VTProcess80.modMain.goSeasonality
			Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
				VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
	End Property
	
End Class
