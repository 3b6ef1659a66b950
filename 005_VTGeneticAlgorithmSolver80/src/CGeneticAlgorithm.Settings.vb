' Exposes the genetic algorithm's run settings, result constraints, fitness choice and profit/APR
' filter thresholds as read/write properties of the partial class, each backed by one private
' field that it reads and writes directly. Every getter copies its field into the return value
' inside a Try block. Its Catch runs only when FilterNativeException returns True; LogError then
' records the exception, its stack trace and the native text, and the getter returns the type's
' default. Setters store the caller's value as given, with no range check, no logging and no
' effect on any other field. A value and its matching Enabled flag must therefore be set
' separately. This file imposes no order on reads and writes.
Imports VTBase80.modOTError

Partial Public Class CGeneticAlgorithm

#Region " Private Declarations "

	'*** Properties ***
	'* Setup Parameters
	'BAR filter defaults
	'* Setup Constraints
	
	'* FEATURES
	
	'*
	'* Fitness Functions
	'*

#End Region

#Region " Setup Parameters "

	''' <summary>
	''' In a VB Get block, assigning to the property name sets the return value. If the Try fails
	''' before that assignment and the filter catches the failure, the caller receives 0. Short
	''' limits the stored count to -32768 through 32767.
	''' </summary>
	Public Property NoOfRules() As Short
		Get
			Const sPROCEDURE As String = "NoOfRules"

			' Starts empty and is passed to FilterNativeException. Whatever text it holds once the
			' filter has run is appended to the logged message after the "NATIVE EXCEPTION
			' INFO/STACK:" heading.
			Dim NativeException As String = String.Empty
			Try

				NoOfRules = mnNoOfRules
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, NativeException)
				' The When filter runs before the stack unwinds. If it returns False, the
				' exception leaves the getter without being logged. When the Catch is entered, the
				' runtime fills Err.Number and Err.Description from ex, so all three arguments
				' describe the same failure. The message joins the managed stack trace, two line
				' breaks, the heading and the native text.
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & NativeException, False)
			End Try
		End Get
		Set(ByVal Value As Short)
			' Stores the value with no validation, so zero or negative counts are kept as given.
			mnNoOfRules = Value
		End Set
	End Property
	
	''' <summary>
	''' Uses the same Short storage and getter pattern as NoOfRules. A caught failure yields 0,
	''' which a caller cannot tell apart from a stored 0.
	''' </summary>
	Public Property Discretization() As Short
		Get
			Const sPROCEDURE As String = "Discretization"

			Dim NativeException As String = String.Empty
			Try

				Discretization = mnDiscretization
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, NativeException)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & NativeException, False)
			End Try
		End Get
		Set(ByVal Value As Short)
			mnDiscretization = Value
		End Set
	End Property

	''' <summary>
	''' A caught failure returns False, which looks the same as a stored False. Manual and Automatic
	''' live in separate fields, and setting one leaves the other unchanged.
	''' </summary>
	Public Property Manual() As Boolean
		Get
			Const sPROCEDURE As String = "Manual"

			Dim NativeException As String = String.Empty
			Try

				Manual = mbManual
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, NativeException)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & NativeException, False)
			End Try

		End Get
		Set(ByVal Value As Boolean)
			mbManual = Value
		End Set
	End Property

	''' <summary>
	''' Short storage caps the value at 32767. A negative or zero size is stored without complaint
	''' by the setter.
	''' </summary>
	Public Property PopulationSize() As Short
		Get
			Const sPROCEDURE As String = "PopulationSize"

			Dim NativeException As String = String.Empty
			Try

				PopulationSize = mnPopulationSize
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, NativeException)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & NativeException, False)
			End Try
		End Get
		Set(ByVal Value As Short)
			mnPopulationSize = Value
		End Set
	End Property
	
	''' <summary>
	''' Uses Integer rather than Short, so values up to 2147483647 fit. A caught failure in the
	''' getter returns 0.
	''' </summary>
	Public Property Iterations() As Integer
		Get
			Const sPROCEDURE As String = "Iterations"

			Dim NativeException As String = String.Empty
			Try

				Iterations = mnIterations
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, NativeException)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & NativeException, False)
			End Try
		End Get
		Set(ByVal Value As Integer)
			mnIterations = Value
		End Set
	End Property
	
	''' <summary>
	''' Declared as Integer and stored unchanged. Nothing in this file ties it to Iterations or
	''' checks one against the other.
	''' </summary>
	Public Property Reinitialize() As Integer
		Get
			Const sPROCEDURE As String = "Reinitialize"

			Dim NativeException As String = String.Empty
			Try

				Reinitialize = mnReinitialize
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, NativeException)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & NativeException, False)
			End Try
		End Get
		Set(ByVal Value As Integer)
			mnReinitialize = Value
		End Set
	End Property

	''' <summary>
	''' The setter keeps Nothing, an empty string or any other text exactly as passed, with no path
	''' checks. A caught getter failure returns Nothing rather than an empty string.
	''' </summary>
	Public Property Path() As String
		Get
			Const sPROCEDURE As String = "Path"

			Dim NativeException As String = String.Empty
			Try

				Path = msPath
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, NativeException)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & NativeException, False)
			End Try
		End Get
		Set(ByVal Value As String)
			msPath = Value
		End Set
	End Property

    ''' <summary>
    ''' VB does not check enum values on assignment. Any underlying integer converted to enuRunFor
    ''' is stored, including one that matches no declared member.
    ''' </summary>
    Public Property RunFor() As enuRunFor
        Get
            Const sPROCEDURE As String = "RunFor"

            Dim NativeException As String = String.Empty
            Try

                RunFor = mnRunFor
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, NativeException)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & NativeException, False)
            End Try
        End Get
        Set(ByVal Value As enuRunFor)
            mnRunFor = Value
        End Set
    End Property
	
	''' <summary>
	''' A plain Boolean switch with the same getter pattern. It is unaffected by the Manual or
	''' Automatic setters.
	''' </summary>
	Public Property DontCare() As Boolean
		Get
			Const sPROCEDURE As String = "DontCare"

			Dim NativeException As String = String.Empty
			Try

				DontCare = mbDontCare
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, NativeException)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & NativeException, False)
			End Try
		End Get
		Set(ByVal Value As Boolean)
			mbDontCare = Value
		End Set
	End Property
	
	''' <summary>
	''' Set independently of Manual. Both flags can hold True, or both False, at the same time,
	''' since neither setter reads or writes the other field.
	''' </summary>
	Public Property Automatic() As Boolean
		Get
			Const sPROCEDURE As String = "Automatic"

			Dim NativeException As String = String.Empty
			Try

				Automatic = mbAutomatic
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, NativeException)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & NativeException, False)
			End Try
		End Get
		Set(ByVal Value As Boolean)
			mbAutomatic = Value
		End Set
	End Property

	''' <summary>
	''' Holds a Boolean despite sharing its naming style with the value properties. A caught getter
	''' failure returns False.
	''' </summary>
	Public Property DataPeriod() As Boolean
		Get
			Const sPROCEDURE As String = "DataPeriod"
			Dim NativeException As String = String.Empty
			Try

				DataPeriod = mbDataPeriod
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, NativeException)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & NativeException, False)
			End Try
		End Get
		Set(ByVal Value As Boolean)
			mbDataPeriod = Value
		End Set
	End Property

	''' <summary>
	''' Stored as an Integer count with no lower bound enforced. A caught failure, like a field
	''' never assigned, reads back as 0.
	''' </summary>
	Public Property BarsPriorTo() As Integer
		Get
			Const sPROCEDURE As String = "BarsPriorTo"

			Dim NativeException As String = String.Empty
			Try

				BarsPriorTo = mnBarsPriorTo
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, NativeException)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & NativeException, False)
			End Try
		End Get
		Set(ByVal Value As Integer)
			mnBarsPriorTo = Value
		End Set
	End Property

	''' <summary>
	''' Date is a value type. Both a never-assigned field and a caught getter failure return
	''' Date.MinValue, so callers cannot use this property alone to tell "not set" from a real
	''' value.
	''' </summary>
	Public Property LastDate() As Date
		Get
			Const sPROCEDURE As String = "LastDate"

			Dim NativeException As String = String.Empty
			Try

				LastDate = mdLastDate
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, NativeException)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & NativeException, False)
			End Try
		End Get
		Set(ByVal Value As Date)
			mdLastDate = Value
		End Set
	End Property
	
	''' <summary>
	''' Short holds whole numbers only, so a fractional rate cannot be stored here. The setter
	''' accepts any value in the Short range, including negatives and values above 100.
	''' </summary>
	Public Property MutationRate() As Short
		Get
			Const sPROCEDURE As String = "MutationRate"

			Dim NativeException As String = String.Empty
			Try

				MutationRate = mnMutationRate
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, NativeException)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & NativeException, False)
			End Try
		End Get
		Set(ByVal Value As Short)
			mnMutationRate = Value
		End Set
	End Property

#End Region

#Region " Setup Constraints "

	''' <summary>
	''' Single keeps about seven significant digits. For example, 0.1 is stored as the nearest
	''' binary value, roughly 0.100000001, which matters when comparing against exact thresholds.
	''' </summary>
	Public Property ConstraintMinProfit() As Single
		Get
			Const sPROCEDURE As String = "ConstraintMinProfit"

			Dim NativeException As String = String.Empty
			Try

				ConstraintMinProfit = mfConstraintMinProfit
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, NativeException)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & NativeException, False)
			End Try

		End Get
		Set(ByVal Value As Single)
			mfConstraintMinProfit = Value
		End Set
	End Property

	''' <summary>
	''' This flag and ConstraintMinProfit are separate fields. Changing the threshold does not
	''' enable it, and disabling the flag does not clear the threshold.
	''' </summary>
	Public Property ConstraintMinProfitEnabled() As Boolean
		Get
			Const sPROCEDURE As String = "ConstraintMinProfitEnabled"

			Dim NativeException As String = String.Empty
			Try

				ConstraintMinProfitEnabled = mbConstraintMinProfitEnabled
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, NativeException)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & NativeException, False)
			End Try
		End Get
		Set(ByVal Value As Boolean)
			mbConstraintMinProfitEnabled = Value
		End Set
	End Property

	''' <summary>
	''' A Single threshold stored exactly as passed. Its Enabled flag is set through
	''' ConstraintMinAPREnabled, not here.
	''' </summary>
	Public Property ConstraintMinAPR() As Single
		Get
			Const sPROCEDURE As String = "ConstraintMinAPR"

			Dim NativeException As String = String.Empty
			Try

				ConstraintMinAPR = mfConstraintMinAPR
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, NativeException)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & NativeException, False)
			End Try
		End Get
		Set(ByVal Value As Single)
			mfConstraintMinAPR = Value
		End Set
	End Property

	''' <summary>
	''' A Single threshold with the usual getter pattern. It returns 0 if the filter catches a
	''' failure during the read.
	''' </summary>
	Public Property ConstraintMinHRProfit() As Single
		Get
			Const sPROCEDURE As String = "ConstraintMinHRProfit"

			Dim NativeException As String = String.Empty
			Try

				ConstraintMinHRProfit = mfConstraintMinHRProfit
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, NativeException)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & NativeException, False)
			End Try
		End Get
		Set(ByVal Value As Single)
			mfConstraintMinHRProfit = Value
		End Set
	End Property
	
	''' <summary>
	''' Stored independently of ConstraintMinAPR, so a caller must set both to have the threshold
	''' and its switch agree.
	''' </summary>
	Public Property ConstraintMinAPREnabled() As Boolean
		Get
			Const sPROCEDURE As String = "ConstraintMinAPREnabled"

			Dim NativeException As String = String.Empty
			Try

				ConstraintMinAPREnabled = mbConstraintMinAPREnabled
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, NativeException)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & NativeException, False)
			End Try
		End Get
		Set(ByVal Value As Boolean)
			mbConstraintMinAPREnabled = Value
		End Set
	End Property

	''' <summary>
	''' Stored as a Single ratio with no lower bound, so zero or negative values are kept. A caught
	''' failure returns 0.
	''' </summary>
	Public Property ConstraintMinRewardRisk() As Single
		Get
			Const sPROCEDURE As String = "ConstraintMinRewardRisk"

			Dim NativeException As String = String.Empty
			Try

				ConstraintMinRewardRisk = mfConstraintMinRewardRisk
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, NativeException)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & NativeException, False)
			End Try

		End Get
		Set(ByVal Value As Single)
			mfConstraintMinRewardRisk = Value
		End Set
	End Property
	
	''' <summary>
	''' An Integer count stored as given. A negative value is accepted by the setter just like any
	''' other.
	''' </summary>
	Public Property ConstraintMinHits() As Integer
		Get
			Const sPROCEDURE As String = "ConstraintMinHits"

			Dim NativeException As String = String.Empty
			Try

				ConstraintMinHits = mnConstraintMinHits
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, NativeException)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & NativeException, False)
			End Try

		End Get
		Set(ByVal Value As Integer)
			mnConstraintMinHits = Value
		End Set
	End Property

	''' <summary>
	''' Toggling this flag leaves ConstraintMinHits unchanged, and the threshold keeps its last
	''' stored value while the flag is False.
	''' </summary>
	Public Property ConstraintMinHitsEnabled() As Boolean
		Get
			Const sPROCEDURE As String = "ConstraintMinHitsEnabled"

			Dim NativeException As String = String.Empty
			Try

				ConstraintMinHitsEnabled = mbConstraintMinHitsEnabled
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, NativeException)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & NativeException, False)
			End Try

		End Get
		Set(ByVal Value As Boolean)
			mbConstraintMinHitsEnabled = Value
		End Set
	End Property
	
	''' <summary>
	''' A Single stored without any range check. The setter applies no clamping to a 0-to-1 or
	''' 0-to-100 scale, so the caller's scale is what is kept.
	''' </summary>
	Public Property ConstraintMinHitRate() As Single
		Get
			Const sPROCEDURE As String = "ConstraintMinHitRate"

			Dim NativeException As String = String.Empty
			Try

				ConstraintMinHitRate = mfConstraintMinHitRate
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, NativeException)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & NativeException, False)
			End Try

		End Get
		Set(ByVal Value As Single)
			mfConstraintMinHitRate = Value
		End Set
	End Property

	''' <summary>
	''' Independent companion switch for ConstraintMinHitRate by name. A caught getter failure
	''' reports False.
	''' </summary>
	Public Property ConstraintMinHitRateEnabled() As Boolean
		Get
			Const sPROCEDURE As String = "ConstraintMinHitRateEnabled"

			Dim NativeException As String = String.Empty
			Try

				ConstraintMinHitRateEnabled = mbConstraintMinHitRateEnabled
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, NativeException)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & NativeException, False)
			End Try

		End Get
		Set(ByVal Value As Boolean)
			mbConstraintMinHitRateEnabled = Value
		End Set
	End Property

	''' <summary>
	''' Unlike the other constraints here, this one is named as a maximum. It is stored exactly as
	''' given, with no check against the minimum thresholds.
	''' </summary>
	Public Property ConstraintMaxExcursion() As Single
		Get
			Const sPROCEDURE As String = "ConstraintMaxExcursion"

			Dim NativeException As String = String.Empty
			Try

				ConstraintMaxExcursion = mfConstraintMaxExcursion
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, NativeException)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & NativeException, False)
			End Try

		End Get
		Set(ByVal Value As Single)
			mfConstraintMaxExcursion = Value
		End Set
	End Property

	''' <summary>
	''' Stored separately from ConstraintMaxExcursion. Each setter changes only its own field.
	''' </summary>
	Public Property ConstraintMaxExcursionEnabled() As Boolean
		Get
			Const sPROCEDURE As String = "ConstraintMaxExcursionEnabled"

			Dim NativeException As String = String.Empty
			Try

				ConstraintMaxExcursionEnabled = mbConstraintMaxExcursionEnabled
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, NativeException)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & NativeException, False)
			End Try

		End Get
		Set(ByVal Value As Boolean)
			mbConstraintMaxExcursionEnabled = Value
		End Set
	End Property

	''' <summary>
	''' An Integer count stored unchanged. A value larger than NoOfRules or negative is accepted,
	''' since the setter compares against nothing.
	''' </summary>
	Public Property ConstraintMinNumActiveGenes() As Integer
		Get
			Const sPROCEDURE As String = "ConstraintMinNumActiveGenes"

			Dim NativeException As String = String.Empty
			Try

				ConstraintMinNumActiveGenes = mnConstraintMinNumActiveGenes
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, NativeException)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & NativeException, False)
			End Try

		End Get
		Set(ByVal Value As Integer)
			mnConstraintMinNumActiveGenes = Value
		End Set
	End Property

#End Region

    ''' <summary>
    ''' Like RunFor, any value converted to enuFitnessType is stored, whether or not it names a
    ''' declared member. A caught getter failure returns the enum's zero value.
    ''' </summary>
    Public Property FitnessType() As enuFitnessType
        Get
            Const sPROCEDURE As String = "FitnessType"

            Dim NativeException As String = String.Empty
            Try

                FitnessType = mnFitnessType

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, NativeException)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & NativeException, False)
            End Try
        End Get
        Set(ByVal Value As enuFitnessType)
            mnFitnessType = Value
        End Set
    End Property

    ''' <summary>
    ''' A Boolean flag with the standard getter pattern. The setter writes only mbRerun and touches
    ''' no other setting.
    ''' </summary>
    Public Property ReRun() As Boolean
        Get
            Const sPROCEDURE As String = "ReRun"

            Dim NativeException As String = String.Empty
            Try

                ReRun = mbRerun

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, NativeException)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & NativeException, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbRerun = Value
        End Set
    End Property

	''' <summary>
	''' Sits outside the constraint region but follows the same Single pattern. The threshold is
	''' independent of FilterProfitEnabled.
	''' </summary>
	Public Property FilterProfit() As Single
		Get
			Const sPROCEDURE As String = "FilterProfit"

			Dim NativeException As String = String.Empty
			Try

				FilterProfit = mfFilterProfit
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, NativeException)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & NativeException, False)
			End Try

		End Get
		Set(ByVal Value As Single)
			mfFilterProfit = Value
		End Set
	End Property

	''' <summary>
	''' Switch for FilterProfit by name. Setting it leaves mfFilterProfit unchanged, and a caught
	''' getter failure returns False.
	''' </summary>
	Public Property FilterProfitEnabled() As Boolean
		Get
			Const sPROCEDURE As String = "FilterProfitEnabled"

			Dim NativeException As String = String.Empty
			Try

				FilterProfitEnabled = mbFilterProfitEnabled
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, NativeException)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & NativeException, False)
			End Try

		End Get
		Set(ByVal Value As Boolean)
			mbFilterProfitEnabled = Value
		End Set
	End Property

	''' <summary>
	''' A Single threshold stored as passed. A caught getter failure returns 0, the same as a field
	''' that was never assigned.
	''' </summary>
	Public Property FilterAPR() As Single
		Get
			Const sPROCEDURE As String = "FilterAPR"

			Dim NativeException As String = String.Empty
			Try

				FilterAPR = mfFilterAPR
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, NativeException)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & NativeException, False)
			End Try

		End Get
		Set(ByVal Value As Single)
			mfFilterAPR = Value
		End Set
	End Property
	
End Class
