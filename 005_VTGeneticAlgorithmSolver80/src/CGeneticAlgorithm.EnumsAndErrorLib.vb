' Declares the genetic algorithm's enumerations, read-only Boolean switches on TypeGALookup, and
' CGeneticAlgorithmLib, a thin public wrapper over the VTBase80.modOTError routines. Every member
' follows the same pattern. The work sits in a Try block whose Catch runs only when
' FilterNativeException accepts the exception, and the handler passes the managed stack and the
' native stack text to LogError with False as the last argument. Each result variable is declared
' before the Try, so a caught exception makes a Boolean member return False instead of
' propagating. An exception the filter rejects goes on to the caller.
Option Strict Off

Imports System.Runtime.InteropServices
Imports VTBase80.modOTError

Partial Public Class CGeneticAlgorithm

    ''' <summary>
    ''' Members are numbered implicitly from 0 (enuPPTFit) to 6 (nnVBATarget), so inserting or
    ''' reordering entries changes the stored value of every later member.
    ''' </summary>
    Public Enum enuFitnessType
        enuPPTFit
        enuAPRFit
        enuHitRateFit
        enuSNRFit
        enuExcursionFit
        enuWildersRiskFit
        nnVBATarget
    End Enum

    ''' <summary>
    ''' Members are numbered explicitly from 1, so an unassigned field of this type holds 0, which
    ''' matches no member.
    ''' </summary>
    Private Enum enuGeneType
        enuBinary = 1
        enuTrinary = 2
        enuContinuous = 3
    End Enum

    ''' <summary>
    ''' rfBoth is 0, so a field of this type that is never assigned means both longs and
    ''' shorts.
    ''' </summary>
    Public Enum enuRunFor
        rfBoth
        rfLong
        rfShort
    End Enum

#Region "TypeGALookup (Type)"
    Partial Public Structure TypeGALookup

        ''' <summary>
        ''' Returns bMinHitRate. This getter and the six that follow only copy a field into a local
        ''' inside the guarded block and return it, giving False if the read is caught.
        ''' </summary>
        Public ReadOnly Property EnableMinHitRate() As Boolean
            Get
                Dim benableMinHitRate As Boolean
                Dim sNativeStack As String = String.Empty

                Try
                    benableMinHitRate = bMinHitRate
                Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
                    ' The non-UI members here pass False as the last argument, while the form's
                    ' button handlers pass True.
                    LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
                End Try

                ' Assigning to the property name sets the return value, and this line is reached
                ' whether or not the Try completed.
                EnableMinHitRate = benableMinHitRate
            End Get
        End Property

        Public ReadOnly Property EnableMaxDeviation() As Boolean
            Get
                Dim benableMaxDeviation As Boolean
                Dim sNativeStack As String = String.Empty

                Try
                    benableMaxDeviation = bMaxDeviation
                Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
                    LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
                End Try

                EnableMaxDeviation = benableMaxDeviation
            End Get
        End Property


        Public ReadOnly Property EnableMinNumActiveGenes() As Boolean
            Get
                Dim benableMinNumActiveGenes As Boolean
                Dim sNativeStack As String = String.Empty

                Try
                    benableMinNumActiveGenes = bMinNumActiveGenes
                Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
                    LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
                End Try

                EnableMinNumActiveGenes = benableMinNumActiveGenes
            End Get
        End Property

        Public ReadOnly Property EnableMaxBarsInTrade() As Boolean
            Get
                Dim benableMaxBarsInTrade As Boolean
                Dim sNativeStack As String = String.Empty

                Try
                    benableMaxBarsInTrade = bMaxBarsInTrade
                Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
                    LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
                End Try

                EnableMaxBarsInTrade = benableMaxBarsInTrade
            End Get
        End Property

        Public ReadOnly Property EnableMinSNR() As Boolean
            Get
                Dim benableMinSNR As Boolean
                Dim sNativeStack As String = String.Empty

                Try
                    benableMinSNR = bMinSNR
                Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
                    LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
                End Try

                EnableMinSNR = benableMinSNR
            End Get
        End Property

        Public ReadOnly Property EnableMinWildersRisk() As Boolean
            Get
                Dim benableMinWildersRisk As Boolean
                Dim sNativeStack As String = String.Empty

                Try
                    benableMinWildersRisk = bMinWildersRisk
                Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
                    LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
                End Try

                EnableMinWildersRisk = benableMinWildersRisk
            End Get
        End Property

        Public ReadOnly Property EnableMinExcursion() As Boolean
            Get
                Dim benableMinExcursion As Boolean
                Dim sNativeStack As String = String.Empty

                Try
                    benableMinExcursion = bMinExcursion
                Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
                    LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
                End Try

                EnableMinExcursion = benableMinExcursion
            End Get
        End Property

    End Structure
#End Region

End Class

''' <summary>
''' Exposes the shared error-handling module through instance methods, so code holding an object of
''' this class can initialise logging, poll and clear the error state, and register exception
''' filters.
''' </summary>
Public Class CGeneticAlgorithmLib
    ''' <summary>
    ''' Passes the log path and file name on unchanged to the module's InitError.
    ''' </summary>
    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
        Dim sNativeStack As String = String.Empty

        Try
            VTBase80.modOTError.InitError(sPath, sLogFileName)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the module's error flag. If reading it throws and the filter accepts, the default
    ''' False is returned, so a failed query reads as no error.
    ''' </summary>
    Public Function ErrorOccurred() As Boolean
        Dim bErrorOccurred As Boolean
        Dim sNativeStack As String = String.Empty

        Try
            bErrorOccurred = VTBase80.modOTError.ErrorOccurred()
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

        ErrorOccurred = bErrorOccurred
    End Function

    ''' <summary>
    ''' Forwards to the module's ResetError, and any caught exception is logged rather than raised.
    ''' </summary>
    Public Sub ResetError()
        Dim sNativeStack As String = String.Empty

        Try
            VTBase80.modOTError.ResetError()
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub

    ''' <summary>
    ''' Raises a test error on purpose so the catch path and LogError can be exercised. A True
    ''' argument raises error number -1 and False raises -2. Err.Raise always throws, so every call
    ''' reaches the filter.
    ''' </summary>
    Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)
        Dim sNativeStack As String = String.Empty

        Try
            ' IIf returns Object, and Option Strict Off lets it convert implicitly to the Integer
            ' error number.
            Err.Raise(IIf(bErrorHasBeenSolved, -1, -2), "CVotingEngineLib.TestErrorHandling", "Testing error handling")
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub

    ''' <summary>
    ''' Registers an exception type name with the module by passing it on unchanged; the overload
    ''' below also passes an error number.
    ''' </summary>
    Public Sub AddFilterException(ByVal sExceptionTypeName As String)
        Dim sNativeStack As String = String.Empty

        Try
            VTBase80.modOTError.AddFilterException(sExceptionTypeName)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub

    ''' <summary>
    ''' Same forwarding as above, with the error number passed as the second argument.
    ''' </summary>
    Public Sub AddFilterException(ByVal sExceptionTypeName As String, ByVal nErrorNr As Integer)
        Dim sNativeStack As String = String.Empty

        Try
            VTBase80.modOTError.AddFilterException(sExceptionTypeName, nErrorNr)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub
End Class
