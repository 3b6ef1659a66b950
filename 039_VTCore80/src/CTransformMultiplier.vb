' Holds one transform name with four adjustable Single settings, and remembers the values it was
' first given so callers can tell whether anything has been edited. Initialize must be called
' first, because it sets both the working copies and the original copies. Until then every value
' is zero, Transform is Nothing and Dirty is False. The property setters change only the working
' copies, and the originals are never touched after Initialize. Dirty compares the two sets, and
' ToString returns the transform text.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTIndicators80
Imports VTUtility80
Imports VTGraphs80
Imports VTVBA80
Imports VTPatternEngine80
Imports VTUIControls80
Imports VTEditor80
<ComClass("F07C50C5-1771-4939-BE8A-673D8E4F8247", "854C5194-A8ED-4430-B890-E753DA7D7F03")> Public Class CTransformMultiplier
	Private msTransform As String
	Private mfHeight As Single
	Private mfRadius As Single
	Private mfBodyColor As Single
	Private mfRoofColor As Single
	
	''' <summary>
	''' Snapshot written only by Initialize; Dirty compares the working fields against these.
	''' </summary>
	Private mfOrigHeight As Single
	Private mfOrigRadius As Single
	Private mfOrigBodyColor As Single
	Private mfOrigRoofColor As Single
	
	''' <summary>
	''' Calling Initialize again rebases the snapshot, so Dirty becomes False even after earlier
	''' edits. The filtered Catch logs only exceptions that FilterNativeException accepts, appending
	''' sNativeStack after the managed trace; any other exception propagates to the caller.
	''' </summary>
	Public Sub Initialize(ByVal sTransform As String, ByVal fHeight As Single, ByVal fRadius As Single, ByVal fBodyColor As Single, ByVal fRoofColor As Single)
		Dim sNativeStack As String = String.Empty
		Try
			msTransform = sTransform
			
			mfHeight = fHeight
			mfRadius = fRadius
			mfBodyColor = fBodyColor
			mfRoofColor = fRoofColor
			
			mfOrigHeight = fHeight
			mfOrigRadius = fRadius
			mfOrigBodyColor = fBodyColor
			mfOrigRoofColor = fRoofColor
		Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
			VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Sub
	
	Public ReadOnly Property Dirty() As Boolean
		Get
			Dim sNativeStack As String = String.Empty
			Try
				' Each field is compared exactly. With Height initialized to 10, setting 12 makes
				' Dirty True and setting 10 again makes it False. Or evaluates all four
				' comparisons rather than stopping at the first difference.
				Dirty = (mfHeight <> mfOrigHeight) Or (mfRadius <> mfOrigRadius) Or (mfBodyColor <> mfOrigBodyColor) Or (mfRoofColor <> mfOrigRoofColor)
			Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
				VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
			End Try
		End Get
	End Property
	
	Public ReadOnly Property Transform() As String
		Get
			Dim sNativeStack As String = String.Empty
			' If the filter accepts and logs an exception here, the getter returns its default
			' value, which is Nothing for String and 0 for Single.
			Try
				Transform = msTransform
			Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
				VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
			End Try
		End Get
	End Property
	
	Public Property Height() As Single
		Get
			Dim sNativeStack As String = String.Empty
			Try
				Height = mfHeight
			Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
				VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
			End Try
		End Get
		Set(ByVal Value As Single)
			' Setters have no error handling and no range check, so any Single is stored as given.
			' A NaN keeps Dirty True, because NaN never equals the original.
			mfHeight = Value
		End Set
	End Property
	
	Public Property Radius() As Single
		Get
			Dim sNativeStack As String = String.Empty
			Try
				Radius = mfRadius
			Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
				VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
			End Try
		End Get
		Set(ByVal Value As Single)
			mfRadius = Value
		End Set
	End Property
	
	Public Property BodyColor() As Single
		Get
			Dim sNativeStack As String = String.Empty
			Try
				BodyColor = mfBodyColor
			Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
				VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
			End Try
		End Get
		Set(ByVal Value As Single)
			mfBodyColor = Value
		End Set
	End Property
	
	Public Property RoofColor() As Single
		Get
			Dim sNativeStack As String = String.Empty
			Try
				RoofColor = mfRoofColor
			Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
				VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
			End Try
		End Get
		Set(ByVal Value As Single)
			mfRoofColor = Value
		End Set
	End Property
	
	Public Overrides Function ToString() As String
		Dim sNativeStack As String = String.Empty
		Try
			' Gives the same text as Transform, so formatting the object as text shows the
			' transform name; it is Nothing before Initialize.
			ToString = msTransform
		Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
			VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Function
End Class
