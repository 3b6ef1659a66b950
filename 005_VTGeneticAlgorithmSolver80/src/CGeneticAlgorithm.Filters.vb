' Holds the settings for the genetic algorithm's result filters, each kept as an on/off switch
' plus a numeric limit. The TypeGALookup structure stores ten switch-and-limit pairs in private
' fields. This part supplies all ten limit getters and three switch getters, and
' CGeneticAlgorithm.EnumsAndErrorLib.vb supplies the other seven switch getters. The class also
' has its own read-write Filter properties backed by m-prefixed class fields, and none of their
' setters writes into a TypeGALookup. Every getter except FilterMaxBarsInTrade guards its read
' with a filtered catch that logs through modOTError.
Option Strict Off
Option Explicit On

Imports VTUtility80
Imports VTBase80
Imports VTReportingEngine80
Imports System.Runtime.Serialization

Partial Public Class CGeneticAlgorithm
    Implements ISerializable

#Region "TypeGALookup"

    Partial Public Structure TypeGALookup

        ''' <summary>
        ''' Fields come in pairs: a Boolean switch and the limit it goes with. TypeGALookup is a
        ''' value type, so assigning it or passing it ByVal copies every field. A copy keeps the
        ''' settings as they were at the moment it was copied. In this part the fields are
        ''' exposed only through read-only properties.
        ''' </summary>
        Private bMinAPR As Boolean
        ''' <summary>
        ''' A new TypeGALookup starts with every switch False and every limit 0, because structure
        ''' fields take their type defaults and none of these fields has an initializer.
        ''' </summary>
        Private fMinAPR As Single
        Private bMinPPT As Boolean
        ''' <summary>
        ''' The f-prefixed limits are Single, so they keep about seven significant digits. A limit
        ''' such as 0.1 is stored as the nearest binary value, not exactly 0.1, and a test for
        ''' equality against it can fail.
        ''' </summary>
        Private fMinPPT As Single
        ''' <summary>
        ''' bMinHitRate is read by EnableMinHitRate in the other part of this structure, while its
        ''' limit fMinHitRate is read by MinHitRate in this file, so the two halves of this pair are
        ''' read in different files.
        ''' </summary>
        Private bMinHitRate As Boolean
        Private fMinHitRate As Single
        ''' <summary>
        ''' nMinHits and nMinNumActiveGenes are the only Integer limits here. They hold whole counts
        ''' and compare exactly, unlike the Single limits.
        ''' </summary>
        Private bMinHits As Boolean
        Private nMinHits As Integer
        Private bMaxDeviation As Boolean
        Private fMaxDeviation As Single
        Private bMinSNR As Boolean
        Private fMinSNR As Single
        Private bMinWildersRisk As Boolean
        Private fMinWildersRisk As Single
        Private bMinExcursion As Boolean
        Private fMinExcursion As Single
        ''' <summary>
        ''' EnableMaxBarsInTrade, in the other part, copies this switch into a local before
        ''' returning it, where this file returns directly from inside Try. On a handled fault both
        ''' forms end with False.
        ''' </summary>
        Private bMaxBarsInTrade As Boolean
        ''' <summary>
        ''' The bars-in-trade limit is a Single, not an Integer. A fractional limit such as 12.5
        ''' is stored as given, not rounded.
        ''' </summary>
        Private fMaxBarsInTrade As Single
        Private bMinNumActiveGenes As Boolean
        Private nMinNumActiveGenes As Integer

        ''' <summary>
        ''' Each limit getter returns its limit whether or not the matching switch is on. A caller
        ''' that wants the effective filter has to read the Enable property as well, because a limit
        ''' of 0 alone does not show whether the filter is active.
        ''' </summary>
        Public ReadOnly Property MinPPT() As Single
            Get
                ' sFunctionName is declared before Try so that the filter expression and the
                ' Catch body share one variable. Whatever it holds when LogError runs is
                ' appended to the stack text under the native-info heading.
                Dim sFunctionName As String = String.Empty
                ' The When clause runs FilterNativeException during the first pass of
                ' exception handling, before the stack unwinds. GetExceptionPointers returns
                ' usable native exception data only at that point, so this call cannot be
                ' moved into the Catch body. If the filter returns False, this handler is
                ' skipped and the exception goes on to the caller without being logged here.
                Try
                    Return Me.fMinPPT
                Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sFunctionName)
                    ' Once the filter accepts the exception, it is logged and the getter
                    ' reaches End Get without a Return. The caller then gets the type's
                    ' default value: 0 for the Single and Integer limits, and False for the
                    ' Enable switches. A fault during a read therefore looks like a zero limit
                    ' or a switched-off filter, not an error.
                    modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFunctionName, False)
                End Try
            End Get
        End Property

        Public ReadOnly Property MinAPR() As Single
            Get
                ' sFunctionName is re-created empty on every call, so native text gathered while
                ' handling a fault in one getter never carries over into the log line of a later
                ' call.
                Dim sFunctionName As String = String.Empty
                Try
                    Return Me.fMinAPR
                Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sFunctionName)
                    ' Inside the Catch, the VB runtime fills Err from ex. Err.Number and
                    ' Err.Description therefore describe the same exception that ex holds, and
                    ' LogError receives it in both forms.
                    modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFunctionName, False)
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Returns the count limit as an Integer. Its switch is EnableMinHits near the end of this
        ''' structure, and the two are read independently.
        ''' </summary>
        Public ReadOnly Property MinHits() As Integer
            Get
                Dim sFunctionName As String = String.Empty
                Try
                    Return Me.nMinHits
                Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sFunctionName)
                    modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFunctionName, False)
                End Try
            End Get
        End Property

        ''' <summary>
        ''' The switch for this limit, EnableMinHitRate, is declared in
        ''' CGeneticAlgorithm.EnumsAndErrorLib.vb. A handled fault gives 0 here and False there,
        ''' which looks the same as a disabled filter with no limit.
        ''' </summary>
        Public ReadOnly Property MinHitRate() As Single
            Get
                Dim sFunctionName As String = String.Empty
                Try
                    Return Me.fMinHitRate
                Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sFunctionName)
                    modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFunctionName, False)
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Returns fMaxDeviation unchanged. Its switch is read by EnableMaxDeviation in the other
        ''' part of this structure.
        ''' </summary>
        Public ReadOnly Property MaxDeviation() As Single
            Get
                Dim sFunctionName As String = String.Empty
                Try
                    Return Me.fMaxDeviation
                Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sFunctionName)
                    modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFunctionName, False)
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Returns the Integer count limit for active genes. A negative stored value comes back as
        ''' it is, because nothing here clamps it to zero.
        ''' </summary>
        Public ReadOnly Property MinNumActiveGenes() As Integer
            Get
                Dim sFunctionName As String = String.Empty
                Try
                    Return Me.nMinNumActiveGenes
                Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sFunctionName)
                    modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFunctionName, False)
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Returns the Single limit with no rounding or conversion. Setting FilterMaxBarsInTrade on
        ''' the class writes mfFilterMaxBarsInTrade, not this structure field.
        ''' </summary>
        Public ReadOnly Property MaxBarsInTrade() As Single
            Get
                Dim sFunctionName As String = String.Empty
                Try
                    Return Me.fMaxBarsInTrade
                Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sFunctionName)
                    modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFunctionName, False)
                End Try
            End Get
        End Property

        ''' <summary>
        ''' MinSNR, MinExcursion and MinWildersRisk pair with switch getters that sit in the other
        ''' part of this structure. Only their limits are read in this file.
        ''' </summary>
        Public ReadOnly Property MinSNR() As Single
            Get
                Dim sFunctionName As String = String.Empty
                Try
                    Return Me.fMinSNR
                Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sFunctionName)
                    modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFunctionName, False)
                End Try
            End Get
        End Property

        Public ReadOnly Property MinExcursion() As Single
            Get
                Dim sFunctionName As String = String.Empty
                Try
                    Return Me.fMinExcursion
                Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sFunctionName)
                    modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFunctionName, False)
                End Try
            End Get
        End Property

        Public ReadOnly Property MinWildersRisk() As Single
            Get
                Dim sFunctionName As String = String.Empty
                Try
                    Return Me.fMinWildersRisk
                Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sFunctionName)
                    modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFunctionName, False)
                End Try
            End Get
        End Property

        ''' <summary>
        ''' These three switch getters return from inside Try, while the seven in the other part
        ''' assign to a local first. Either way, a handled fault ends with False.
        ''' </summary>
        Public ReadOnly Property EnableMinPPT() As Boolean
            Get
                Dim sFunctionName As String = String.Empty
                Try
                    Return Me.bMinPPT
                Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sFunctionName)
                    modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFunctionName, False)
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Pairs with MinAPR above. The switch and the limit are separate fields, so reading one
        ''' never depends on the other having been set.
        ''' </summary>
        Public ReadOnly Property EnableMinAPR() As Boolean
            Get
                Dim sFunctionName As String = String.Empty
                Try
                    Return Me.bMinAPR
                Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sFunctionName)
                    modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFunctionName, False)
                End Try
            End Get
        End Property

        Public ReadOnly Property EnableMinHits() As Boolean
            Get
                Dim sFunctionName As String = String.Empty
                Try
                    Return Me.bMinHits
                Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sFunctionName)
                    modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFunctionName, False)
                End Try
            End Get
        End Property

    End Structure

#End Region


    ''' <summary>
    ''' Each Filter property pairs with a matching Enabled property and is backed by its own class
    ''' field. A filter is described by two independent writes, so a reader between them sees the
    ''' new value of one together with the old value of the other.
    ''' </summary>
    Public Property FilterAPREnabled() As Boolean
        Get
            Dim sFunctionName As String = String.Empty
            Try
                ' The class getters use the same guard as the structure's getters. When a
                ' fault is logged here, the result is likewise False or 0.
                Return mbFilterAPREnabled
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sFunctionName)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFunctionName, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            ' Setters store the value exactly as given. They do no range check, and they are
            ' not wrapped like the getters. Zero or negative limits are kept as they are.
            ' Turning a switch on does not require its limit to have been set first; the limit
            ' keeps its last value, which is 0 if it was never assigned.
            mbFilterAPREnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' The standard-deviation limit is a Single. Its setter keeps any value as given, including 0
    ''' or negative values.
    ''' </summary>
    Public Property FilterStdDev() As Single
        Get
            Dim sFunctionName As String = String.Empty
            Try
                Return mfFilterStdDev
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sFunctionName)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFunctionName, False)
            End Try
        End Get
        Set(ByVal Value As Single)
            mfFilterStdDev = Value
        End Set
    End Property

    ''' <summary>
    ''' Pairs with FilterStdDev. Switching it on does not check that FilterStdDev was ever assigned.
    ''' </summary>
    Public Property FilterStdDevEnabled() As Boolean
        Get
            Dim sFunctionName As String = String.Empty
            Try
                Return mbFilterStdDevEnabled
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sFunctionName)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFunctionName, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbFilterStdDevEnabled = Value
        End Set
    End Property


    ''' <summary>
    ''' With Option Strict Off, a caller may assign a fractional number here and VB converts it
    ''' implicitly, rounding halves to even. For example, 2.5 is stored as 2 and 3.5 as 4, and the
    ''' getter then returns that rounded count.
    ''' </summary>
    Public Property FilterHits() As Integer
        Get
            Dim sFunctionName As String = String.Empty
            Try
                Return mnFilterHits
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sFunctionName)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFunctionName, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnFilterHits = Value
        End Set
    End Property

    ''' <summary>
    ''' The switch for FilterHits. Its getter falls back to False on a handled fault, the same as
    ''' when the switch is off.
    ''' </summary>
    Public Property FilterHitsEnabled() As Boolean
        Get
            Dim sFunctionName As String = String.Empty
            Try
                Return mbFilterHitsEnabled
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sFunctionName)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFunctionName, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbFilterHitsEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' The hit-rate limit is a Single and is stored without any range check, so a value above 1 or
    ''' below 0 is kept as given.
    ''' </summary>
    Public Property FilterHitRate() As Single
        Get
            Dim sFunctionName As String = String.Empty
            Try
                Return mfFilterHitRate
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sFunctionName)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFunctionName, False)
            End Try
        End Get
        Set(ByVal Value As Single)
            mfFilterHitRate = Value
        End Set
    End Property

    Public Property FilterHitRateEnabled() As Boolean
        Get
            Dim sFunctionName As String = String.Empty
            Try
                Return mbFilterHitRateEnabled
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sFunctionName)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFunctionName, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbFilterHitRateEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' FilterRuleNumber and its switch have no counterpart among the TypeGALookup fields above.
    ''' They exist only as class fields.
    ''' </summary>
    Public Property FilterRuleNumber() As Integer
        Get
            Dim sFunctionName As String = String.Empty
            Try
                Return mnFilterRuleNumber
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sFunctionName)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFunctionName, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnFilterRuleNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' The switch for FilterRuleNumber. Like the other Enabled setters, it writes only its own
    ''' field.
    ''' </summary>
    Public Property FilterRuleNumberEnabled() As Boolean
        Get
            Dim sFunctionName As String = String.Empty
            Try
                Return mbFilterRuleNumberEnabled
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sFunctionName)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFunctionName, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbFilterRuleNumberEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' The active-genes count is an Integer, so the implicit rounding described for FilterHits also
    ''' applies to values assigned here.
    ''' </summary>
    Public Property FilterMinNumActiveGenes() As Integer
        Get
            Dim sFunctionName As String = String.Empty
            Try
                Return mnFilterMinNumActiveGenes
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sFunctionName)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFunctionName, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnFilterMinNumActiveGenes = Value
        End Set
    End Property

    ''' <summary>
    ''' The switch for FilterMinNumActiveGenes. A handled fault in its getter reads as False.
    ''' </summary>
    Public Property FilterMinNumActiveGenesEnabled() As Boolean
        Get
            Dim sFunctionName As String = String.Empty
            Try
                Return mbFilterMinNumActiveGenesEnabled
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sFunctionName)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFunctionName, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbFilterMinNumActiveGenesEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' The SNR limit is a Single. Its setter stores values as given, so a negative limit is kept.
    ''' </summary>
    Public Property FilterMinSNR() As Single
        Get
            Dim sFunctionName As String = String.Empty
            Try
                Return mfFilterMinSNR
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sFunctionName)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFunctionName, False)
            End Try
        End Get
        Set(ByVal Value As Single)
            mfFilterMinSNR = Value
        End Set
    End Property

    Public Property FilterMinSNREnabled() As Boolean
        Get
            Dim sFunctionName As String = String.Empty
            Try
                Return mbFilterMinSNREnabled
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sFunctionName)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFunctionName, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbFilterMinSNREnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' The excursion limit is a Single with no range check in its setter.
    ''' </summary>
    Public Property FilterMinExcursion() As Single
        Get
            Dim sFunctionName As String = String.Empty
            Try
                Return mfFilterMinExcursion
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sFunctionName)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFunctionName, False)
            End Try
        End Get
        Set(ByVal Value As Single)
            mfFilterMinExcursion = Value
        End Set
    End Property

    Public Property FilterMinExcursionEnabled() As Boolean
        Get
            Dim sFunctionName As String = String.Empty
            Try
                Return mbFilterMinExcursionEnabled
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sFunctionName)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFunctionName, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbFilterMinExcursionEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' The Wilder's risk limit is a Single, stored exactly as the caller passes it.
    ''' </summary>
    Public Property FilterMinWildersRisk() As Single
        Get
            Dim sFunctionName As String = String.Empty
            Try
                Return mfFilterMinWildersRisk
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sFunctionName)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFunctionName, False)
            End Try
        End Get
        Set(ByVal Value As Single)
            mfFilterMinWildersRisk = Value
        End Set
    End Property

    Public Property FilterMinWildersRiskEnabled() As Boolean
        Get
            Dim sFunctionName As String = String.Empty
            Try
                Return mbFilterMinWildersRiskEnabled
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sFunctionName)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFunctionName, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbFilterMinWildersRiskEnabled = Value
        End Set
    End Property

    Public Property FilterMaxBarsInTrade() As Single
        Get
            ' This getter has none of the filter-and-log wrapping used by the other getters.
            ' An exception raised here reaches the caller directly, and the read does not fall
            ' back to 0.
            Return mfFilterMaxBarsInTrade
        End Get
        Set(ByVal Value As Single)
            ' Like the other setters, stores the Single as given. A fractional bar count such as
            ' 12.5 stays fractional in mfFilterMaxBarsInTrade.
            mfFilterMaxBarsInTrade = Value
        End Set
    End Property

    ''' <summary>
    ''' This switch keeps the guarded getter while its limit property does not. A fault during a
    ''' read therefore shows up differently for the pair: False here, but an exception from
    ''' FilterMaxBarsInTrade.
    ''' </summary>
    Public Property FilterMaxBarsInTradeEnabled() As Boolean
        Get
            Dim sFunctionName As String = String.Empty
            Try
                Return mbFilterMaxBarsInTradeEnabled
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sFunctionName)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFunctionName, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbFilterMaxBarsInTradeEnabled = Value
        End Set
    End Property

End Class
