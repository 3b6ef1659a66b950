' Holds one pattern record per enuPatternPower level and exposes it to COM clients through indexed
' properties. Each Final* property reads or writes a single field of the record selected by its
' nStrength argument, and Reset returns every record to empty values. All members share the one
' array, so a write through any property is seen by the others and by GetPatternCollection.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase80

<ComClass("6883AE46-F409-4471-AA15-25CEE8BE8FA6", "BBDF75C9-86AB-4C01-8056-B3E0ABFCB8D2")> Public Class CPatternInfo
	
	''' <summary>
	''' Upper bound is enuPatternPower5, so valid indices run from 0 to that enum value; every
	''' property uses its nStrength argument directly as the index.
	''' </summary>
	Private matPatternInfo(enuPatternPower.enuPatternPower5) As TypePatternInfo
	
	Public Sub Reset()
		Dim sNativeStack As String = String.Empty
		Try
			Dim nCount As Integer
			
			' The bound of 5 is fixed in the loop rather than read from the array, so it must stay
			' in step with the enuPatternPower5 upper bound of matPatternInfo.
			For nCount = 0 To 5
				matPatternInfo(nCount).sPattern = ""
				matPatternInfo(nCount).sShortName = ""
				matPatternInfo(nCount).nDirection = enuPatternDirection.enuNone
				matPatternInfo(nCount).nStrength = enuPatternPower.enuPatternPowerOff
				' A fixed date serves as the cleared value for dDate.
				matPatternInfo(nCount).dDate = #1/1/1970#
			Next nCount
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
			Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Sub
	
	
	''' <summary>
	''' Returns the field itself, not a copy, since arrays are reference types, so callers can
	''' change the stored records through the returned array.
	''' </summary>
	Public ReadOnly Property GetPatternCollection() As TypePatternInfo()
		Get
			Dim sNativeStack As String = String.Empty
			Try
				GetPatternCollection = matPatternInfo
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
				Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
			End Try
		End Get
	End Property
	
	Public Property FinalPattern(ByVal nStrength As enuPatternPower) As String
		Get
			Dim sNativeStack As String = String.Empty
			Try
				' If the read fails and the filter accepts it, the error is logged and the getter
				' returns the type's default, Nothing for a String.
				FinalPattern = matPatternInfo(nStrength).sPattern
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
				Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
			End Try
		End Get
		Set(ByVal sFinalPattern As String)
			' Setters have no Try block, so an out-of-range nStrength raises straight to the
			' caller.
			matPatternInfo(nStrength).sPattern = sFinalPattern
		End Set
	End Property
	
	Public Property FinalShortName(ByVal nStrength As enuPatternPower) As String
		Get
			Dim sNativeStack As String = String.Empty
			Try
				FinalShortName = matPatternInfo(nStrength).sShortName
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
				Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
			End Try
		End Get
		Set(ByVal sFinalShortName As String)
			matPatternInfo(nStrength).sShortName = sFinalShortName
		End Set
	End Property
	
	Public Property FinalDirection(ByVal nStrength As enuPatternPower) As enuPatternDirection
		Get
			Dim sNativeStack As String = String.Empty
			Try
				FinalDirection = matPatternInfo(nStrength).nDirection
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
				Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
			End Try
		End Get
		Set(ByVal nFinalDirection As enuPatternDirection)
			matPatternInfo(nStrength).nDirection = nFinalDirection
		End Set
	End Property
	
	''' <summary>
	''' The index argument and the stored value share the enuPatternPower type but are independent;
	''' record 2 may hold any strength.
	''' </summary>
	Public Property FinalStrength(ByVal nStrength As enuPatternPower) As enuPatternPower
		Get
			Dim sNativeStack As String = String.Empty
			Try
				FinalStrength = matPatternInfo(nStrength).nStrength
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
				Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
			End Try
		End Get
		Set(ByVal nFinalStrength As enuPatternPower)
			matPatternInfo(nStrength).nStrength = nFinalStrength
		End Set
	End Property
	
	Public Property FinalDate(ByVal nStrength As enuPatternPower) As Date
		Get
			Dim sNativeStack As String = String.Empty
			Try
				FinalDate = matPatternInfo(nStrength).dDate
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
				Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
			End Try
		End Get
		Set(ByVal dFinalDate As Date)
			matPatternInfo(nStrength).dDate = dFinalDate
		End Set
	End Property
End Class
