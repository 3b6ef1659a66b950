' Holds an account's commission and slippage figures and turns them into the commission on one
' trade. The properties only store and return the private fields. CalculateCommissions reads those
' fields, picks a branch by symbol type and, for every other type, applies the stock base, then
' the incremental charge, then the minimum and last the maximum. SetCommissions copies every
' figure from another ICommissions, and ToBinary and FromBinary write and read them all in one
' fixed order. A field added to the class must therefore be added to all three in step. No figure
' is checked when it is set, so zero or negative rates pass through into the results.
Imports VTBase80

Namespace Global.VTUtility80

    ''' <summary>
    ''' An account's commission schedule, which the program names VTUtility80.CCommissions: it
    ''' stands here with the accounts that carry it. Stocks pay a flat amount per share or per
    ''' trade, or a percent of the trade's value, with an optional extra per share above a limit
    ''' and an optional minimum and maximum; funds a flat amount or a percent; options an amount
    ''' per trade plus one per contract; futures a flat amount per contract or per trade. The
    ''' slippage figures are kept for the trade simulations that read them.
    ''' </summary>
    Public Class CCommissions
        Implements ICommissions

        ''' <summary>
        ''' Stock base rate: a percent of trade value when the type is percent, otherwise an amount
        ''' per share or per trade, chosen by the reference field below.
        ''' </summary>
        Private mdCommissionStocks As Double
        Private mnCommissionTypeStocks As enuCalculationMethod
        ''' <summary>
        ''' Read only when the stock type is not percent; a percent rate ignores it.
        ''' </summary>
        Private mnCommissionReferenceStocks As enuCommissionReference
        ''' <summary>
        ''' The cap is applied last, after the minimum, so a cap below the minimum wins and the
        ''' result can fall under the minimum.
        ''' </summary>
        Private mbMaxCommissionEnabled As Boolean
        Private mdMaxCommission As Double
        Private mnMaxCommissionType As enuCalculationMethod
        ''' <summary>
        ''' The minimum has no type field: it is always a plain amount, compared with the stock
        ''' commission after any incremental charge.
        ''' </summary>
        Private mbMinCommissionEnabled As Boolean
        Private mdMinCommission As Double
        ''' <summary>
        ''' Extra charge on each share beyond the limit; per share, or a percent of those shares'
        ''' value, by its type.
        ''' </summary>
        Private mbIncrementalCommissionEnabled As Boolean
        Private mdIncrementalCommission As Double
        Private mnIncrementalCommissionType As enuCalculationMethod
        ''' <summary>
        ''' A whole share count compared with the absolute quantity. Only the excess above it is
        ''' charged, and a limit of 0 charges every share.
        ''' </summary>
        Private mnIncrementalCommissionLimit As Integer
        Private mdCommissionFunds As Double
        Private mnCommissionTypeFunds As enuCalculationMethod
        ''' <summary>
        ''' Options have no type or reference field: both figures are charged on every option trade.
        ''' </summary>
        Private mdCommissionOptionsPerTrade As Double
        Private mdCommissionOptionsPerContract As Double
        ''' <summary>
        ''' Futures rate: a percent of value, or per contract or per trade by the futures reference.
        ''' Spreads and commodities use it too.
        ''' </summary>
        Private mdCommissionFutures As Double
        Private mnCommissionTypeFutures As enuCalculationMethod
        Private mnCommissionReferenceFutures As enuCommissionReference
        ''' <summary>
        ''' CalculateCommissions reads none of the slippage figures; here they are only stored,
        ''' copied and serialized.
        ''' </summary>
        Private mdSlippageStocks As Double
        Private mnSlippageTypeStocks As enuCalculationMethod
        Private mdSlippageFunds As Double
        Private mnSlippageTypeFunds As enuCalculationMethod
        Private mdSlippageOptions As Double
        Private mnSlippageTypeOptions As enuCalculationMethod
        Private mdSlippageFutures As Double
        Private mnSlippageTypeFutures As enuCalculationMethod

        Public Property CommissionStocks() As Double Implements ICommissions.CommissionStocks
            Get
                Return mdCommissionStocks
            End Get
            Set(ByVal Value As Double)
                mdCommissionStocks = Value
            End Set
        End Property

        Public Property CommissionTypeStocks() As enuCalculationMethod Implements ICommissions.CommissionTypeStocks
            Get
                Return mnCommissionTypeStocks
            End Get
            Set(ByVal Value As enuCalculationMethod)
                mnCommissionTypeStocks = Value
            End Set
        End Property

        Public Property CommissionReferenceStocks() As enuCommissionReference Implements ICommissions.CommissionReferenceStocks
            Get
                Return mnCommissionReferenceStocks
            End Get
            Set(ByVal Value As enuCommissionReference)
                mnCommissionReferenceStocks = Value
            End Set
        End Property

        Public Property MaxCommissionEnabled() As Boolean Implements ICommissions.MaxCommissionEnabled
            Get
                Return mbMaxCommissionEnabled
            End Get
            Set(ByVal Value As Boolean)
                mbMaxCommissionEnabled = Value
            End Set
        End Property

        ''' <summary>
        ''' An amount or a percent of trade value, depending on MaxCommissionType.
        ''' </summary>
        Public Property MaxCommission() As Double Implements ICommissions.MaxCommission
            Get
                Return mdMaxCommission
            End Get
            Set(ByVal Value As Double)
                mdMaxCommission = Value
            End Set
        End Property

        Public Property MaxCommissionType() As enuCalculationMethod Implements ICommissions.MaxCommissionType
            Get
                Return mnMaxCommissionType
            End Get
            Set(ByVal Value As enuCalculationMethod)
                mnMaxCommissionType = Value
            End Set
        End Property

        Public Property MinCommissionEnabled() As Boolean Implements ICommissions.MinCommissionEnabled
            Get
                Return mbMinCommissionEnabled
            End Get
            Set(ByVal Value As Boolean)
                mbMinCommissionEnabled = Value
            End Set
        End Property

        Public Property MinCommission() As Double Implements ICommissions.MinCommission
            Get
                Return mdMinCommission
            End Get
            Set(ByVal Value As Double)
                mdMinCommission = Value
            End Set
        End Property

        Public Property IncrementalCommissionEnabled() As Boolean Implements ICommissions.IncrementalCommissionEnabled
            Get
                Return mbIncrementalCommissionEnabled
            End Get
            Set(ByVal Value As Boolean)
                mbIncrementalCommissionEnabled = Value
            End Set
        End Property

        Public Property IncrementalCommission() As Double Implements ICommissions.IncrementalCommission
            Get
                Return mdIncrementalCommission
            End Get
            Set(ByVal Value As Double)
                mdIncrementalCommission = Value
            End Set
        End Property

        Public Property IncrementalCommissionType() As enuCalculationMethod Implements ICommissions.IncrementalCommissionType
            Get
                Return mnIncrementalCommissionType
            End Get
            Set(ByVal Value As enuCalculationMethod)
                mnIncrementalCommissionType = Value
            End Set
        End Property

        ''' <summary>
        ''' Compared against the absolute trade quantity, so long and short trades use the same
        ''' limit.
        ''' </summary>
        Public Property IncrementalCommissionLimit() As Integer Implements ICommissions.IncrementalCommissionLimit
            Get
                Return mnIncrementalCommissionLimit
            End Get
            Set(ByVal Value As Integer)
                mnIncrementalCommissionLimit = Value
            End Set
        End Property

        Public Property CommissionFunds() As Double Implements ICommissions.CommissionFunds
            Get
                Return mdCommissionFunds
            End Get
            Set(ByVal Value As Double)
                mdCommissionFunds = Value
            End Set
        End Property

        Public Property CommissionTypeFunds() As enuCalculationMethod Implements ICommissions.CommissionTypeFunds
            Get
                Return mnCommissionTypeFunds
            End Get
            Set(ByVal Value As enuCalculationMethod)
                mnCommissionTypeFunds = Value
            End Set
        End Property

        Public Property CommissionOptionsPerTrade() As Double Implements ICommissions.CommissionOptionsPerTrade
            Get
                Return mdCommissionOptionsPerTrade
            End Get
            Set(ByVal Value As Double)
                mdCommissionOptionsPerTrade = Value
            End Set
        End Property

        ''' <summary>
        ''' Multiplied by the absolute number of contracts and added to the per-trade amount.
        ''' </summary>
        Public Property CommissionOptionsPerContract() As Double Implements ICommissions.CommissionOptionsPerContract
            Get
                Return mdCommissionOptionsPerContract
            End Get
            Set(ByVal Value As Double)
                mdCommissionOptionsPerContract = Value
            End Set
        End Property

        Public Property CommissionFutures() As Double Implements ICommissions.CommissionFutures
            Get
                Return mdCommissionFutures
            End Get
            Set(ByVal Value As Double)
                mdCommissionFutures = Value
            End Set
        End Property

        Public Property CommissionTypeFutures() As enuCalculationMethod Implements ICommissions.CommissionTypeFutures
            Get
                Return mnCommissionTypeFutures
            End Get
            Set(ByVal Value As enuCalculationMethod)
                mnCommissionTypeFutures = Value
            End Set
        End Property

        ''' <summary>
        ''' Ignored whenever CommissionTypeFutures is percent.
        ''' </summary>
        Public Property CommissionReferenceFutures() As enuCommissionReference Implements ICommissions.CommissionReferenceFutures
            Get
                Return mnCommissionReferenceFutures
            End Get
            Set(ByVal Value As enuCommissionReference)
                mnCommissionReferenceFutures = Value
            End Set
        End Property

        Public Property SlippageStocks() As Double Implements ICommissions.SlippageStocks
            Get
                Return mdSlippageStocks
            End Get
            Set(ByVal Value As Double)
                mdSlippageStocks = Value
            End Set
        End Property

        Public Property SlippageTypeStocks() As enuCalculationMethod Implements ICommissions.SlippageTypeStocks
            Get
                Return mnSlippageTypeStocks
            End Get
            Set(ByVal Value As enuCalculationMethod)
                mnSlippageTypeStocks = Value
            End Set
        End Property

        Public Property SlippageFunds() As Double Implements ICommissions.SlippageFunds
            Get
                Return mdSlippageFunds
            End Get
            Set(ByVal Value As Double)
                mdSlippageFunds = Value
            End Set
        End Property

        Public Property SlippageTypeFunds() As enuCalculationMethod Implements ICommissions.SlippageTypeFunds
            Get
                Return mnSlippageTypeFunds
            End Get
            Set(ByVal Value As enuCalculationMethod)
                mnSlippageTypeFunds = Value
            End Set
        End Property

        Public Property SlippageOptions() As Double Implements ICommissions.SlippageOptions
            Get
                Return mdSlippageOptions
            End Get
            Set(ByVal Value As Double)
                mdSlippageOptions = Value
            End Set
        End Property

        Public Property SlippageTypeOptions() As enuCalculationMethod Implements ICommissions.SlippageTypeOptions
            Get
                Return mnSlippageTypeOptions
            End Get
            Set(ByVal Value As enuCalculationMethod)
                mnSlippageTypeOptions = Value
            End Set
        End Property

        Public Property SlippageFutures() As Double Implements ICommissions.SlippageFutures
            Get
                Return mdSlippageFutures
            End Get
            Set(ByVal Value As Double)
                mdSlippageFutures = Value
            End Set
        End Property

        Public Property SlippageTypeFutures() As enuCalculationMethod Implements ICommissions.SlippageTypeFutures
            Get
                Return mnSlippageTypeFutures
            End Get
            Set(ByVal Value As enuCalculationMethod)
                mnSlippageTypeFutures = Value
            End Set
        End Property

        ''' <summary>
        ''' The commission of one entry or exit of dQuantity at dPrice.
        ''' </summary>
        Public Function CalculateCommissions(ByVal oProfitData As IProfitData, ByVal nSymbolType As enuSymbolType, ByVal dQuantity As Double, ByVal dPrice As Double, ByVal bEntry As Boolean) As Double Implements ICommissions.CalculateCommissions
            ' The sign of the quantity is dropped, so shorts and covers cost the same as buys and
            ' sells of the same size. The price is used as given.
            Dim dQuantityHeld As Double = Math.Abs(dQuantity)
            Dim dValue As Double = dQuantityHeld * dPrice
            Dim dCommission As Double
            Dim dMaximum As Double

            ' Funds, options and futures return from inside this Select, so the incremental
            ' charge, minimum and maximum apply only to the types that fall through to the stock
            ' rules.
            Select Case nSymbolType
                Case enuSymbolType.enuSymbolTypeFund
                    ' A percent fund rate of 0.5 on 100 units at 20 gives a value of 2000 and a
                    ' commission of 2000 × 0.5 / 100 = 10. Any other type returns the rate as a
                    ' flat amount.
                    Return If(mnCommissionTypeFunds = enuCalculationMethod.enuCalculationMethodPercent, dValue * mdCommissionFunds / 100, mdCommissionFunds)

                Case enuSymbolType.enuSymbolTypeOption
                    ' 5 per trade plus 0.75 per contract on a 10-contract order gives 5 + 7.5 =
                    ' 12.5.
                    Return mdCommissionOptionsPerTrade + mdCommissionOptionsPerContract * dQuantityHeld

                Case enuSymbolType.enuSymbolTypeFuture, enuSymbolType.enuSymbolTypeFutureSpread, enuSymbolType.enuSymbolTypeCommodity
                    ' Percent is checked before the reference, so a percent futures rate ignores
                    ' per-contract versus per-trade.
                    If mnCommissionTypeFutures = enuCalculationMethod.enuCalculationMethodPercent Then Return dValue * mdCommissionFutures / 100
                    ' A per-contract rate of 2.5 on 4 contracts gives 10. Any other reference
                    ' returns 2.5 for the whole trade.
                    Return If(mnCommissionReferenceFutures = enuCommissionReference.enuShareContract, mdCommissionFutures * dQuantityHeld, mdCommissionFutures)
            End Select

            ' Example: a 500-share short at 20 gives a value of 10000. At a percent rate of 0.1
            ' the base is 10000 × 0.1 / 100 = 10. Per share at 0.01 it is 5. Per trade it is the
            ' rate itself.
            If mnCommissionTypeStocks = enuCalculationMethod.enuCalculationMethodPercent Then
                dCommission = dValue * mdCommissionStocks / 100
            ElseIf mnCommissionReferenceStocks = enuCommissionReference.enuShareContract Then
                dCommission = mdCommissionStocks * dQuantityHeld
            Else
                dCommission = mdCommissionStocks
            End If

            ' The test is strictly greater, so a trade of exactly the limit pays nothing extra.
            If mbIncrementalCommissionEnabled AndAlso dQuantityHeld > mnIncrementalCommissionLimit Then
                If mnIncrementalCommissionType = enuCalculationMethod.enuCalculationMethodPercent Then
                    ' Percent form: 500 shares at 20 over a limit of 300, at 0.05 percent, add 200
                    ' × 20 × 0.05 / 100 = 2.
                    dCommission += (dQuantityHeld - mnIncrementalCommissionLimit) * dPrice * mdIncrementalCommission / 100
                Else
                    ' Flat form: the same 200 excess shares at 0.005 each add 1, turning a base of
                    ' 5 into 6.
                    dCommission += (dQuantityHeld - mnIncrementalCommissionLimit) * mdIncrementalCommission
                End If
            End If

            ' Continuing the example, a minimum of 10 raises 6 to 10.
            If mbMinCommissionEnabled AndAlso dCommission < mdMinCommission Then dCommission = mdMinCommission
            If mbMaxCommissionEnabled Then
                ' A percent cap of 0.05 on a value of 10000 is 5, so the 10 from the minimum is
                ' cut to 5. The cap is computed per call from that trade's value.
                dMaximum = If(mnMaxCommissionType = enuCalculationMethod.enuCalculationMethodPercent, dValue * mdMaxCommission / 100, mdMaxCommission)
                If dCommission > dMaximum Then dCommission = dMaximum
            End If
            Return dCommission
        End Function

        ''' <summary>
        ''' Copies each figure from the source. Every field is a value type, so later changes to
        ''' either object do not affect the other.
        ''' </summary>
        Public Sub SetCommissions(ByVal oCommissions As ICommissions) Implements ICommissions.SetCommissions
            mdCommissionStocks = oCommissions.CommissionStocks
            mnCommissionTypeStocks = oCommissions.CommissionTypeStocks
            mnCommissionReferenceStocks = oCommissions.CommissionReferenceStocks
            mbMaxCommissionEnabled = oCommissions.MaxCommissionEnabled
            mdMaxCommission = oCommissions.MaxCommission
            mnMaxCommissionType = oCommissions.MaxCommissionType
            mbMinCommissionEnabled = oCommissions.MinCommissionEnabled
            mdMinCommission = oCommissions.MinCommission
            mbIncrementalCommissionEnabled = oCommissions.IncrementalCommissionEnabled
            mdIncrementalCommission = oCommissions.IncrementalCommission
            mnIncrementalCommissionType = oCommissions.IncrementalCommissionType
            mnIncrementalCommissionLimit = oCommissions.IncrementalCommissionLimit
            mdCommissionFunds = oCommissions.CommissionFunds
            mnCommissionTypeFunds = oCommissions.CommissionTypeFunds
            mdCommissionOptionsPerTrade = oCommissions.CommissionOptionsPerTrade
            mdCommissionOptionsPerContract = oCommissions.CommissionOptionsPerContract
            mdCommissionFutures = oCommissions.CommissionFutures
            mnCommissionTypeFutures = oCommissions.CommissionTypeFutures
            mnCommissionReferenceFutures = oCommissions.CommissionReferenceFutures
            mdSlippageStocks = oCommissions.SlippageStocks
            mnSlippageTypeStocks = oCommissions.SlippageTypeStocks
            mdSlippageFunds = oCommissions.SlippageFunds
            mnSlippageTypeFunds = oCommissions.SlippageTypeFunds
            mdSlippageOptions = oCommissions.SlippageOptions
            mnSlippageTypeOptions = oCommissions.SlippageTypeOptions
            mdSlippageFutures = oCommissions.SlippageFutures
            mnSlippageTypeFutures = oCommissions.SlippageTypeFutures
        End Sub

        ''' <summary>
        ''' Writes every figure in the order FromBinary reads them.
        ''' </summary>
        Public Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter) Implements ICommissions.ToBinary
            ' The layout is 12 Doubles at 8 bytes, 12 Int32s at 4 bytes (the enums and the limit)
            ' and 3 Booleans at 1 byte, 147 bytes in all. There is no version marker or length, so
            ' reordering, adding or removing a write breaks every stored copy unless FromBinary
            ' changes with it.
            oWriter.Write(mdCommissionStocks)
            oWriter.Write(CInt(mnCommissionTypeStocks))
            oWriter.Write(CInt(mnCommissionReferenceStocks))
            oWriter.Write(mbMaxCommissionEnabled)
            oWriter.Write(mdMaxCommission)
            oWriter.Write(CInt(mnMaxCommissionType))
            oWriter.Write(mbMinCommissionEnabled)
            oWriter.Write(mdMinCommission)
            oWriter.Write(mbIncrementalCommissionEnabled)
            oWriter.Write(mdIncrementalCommission)
            oWriter.Write(CInt(mnIncrementalCommissionType))
            oWriter.Write(mnIncrementalCommissionLimit)
            oWriter.Write(mdCommissionFunds)
            oWriter.Write(CInt(mnCommissionTypeFunds))
            oWriter.Write(mdCommissionOptionsPerTrade)
            oWriter.Write(mdCommissionOptionsPerContract)
            oWriter.Write(mdCommissionFutures)
            oWriter.Write(CInt(mnCommissionTypeFutures))
            oWriter.Write(CInt(mnCommissionReferenceFutures))
            oWriter.Write(mdSlippageStocks)
            oWriter.Write(CInt(mnSlippageTypeStocks))
            oWriter.Write(mdSlippageFunds)
            oWriter.Write(CInt(mnSlippageTypeFunds))
            oWriter.Write(mdSlippageOptions)
            oWriter.Write(CInt(mnSlippageTypeOptions))
            oWriter.Write(mdSlippageFutures)
            oWriter.Write(CInt(mnSlippageTypeFutures))
        End Sub

        ''' <summary>
        ''' Reads must match ToBinary one for one. A stream that ends early makes BinaryReader
        ''' throw, leaving the fields read before that point already overwritten.
        ''' </summary>
        Public Sub FromBinary(ByVal oReader As System.IO.BinaryReader) Implements ICommissions.FromBinary
            mdCommissionStocks = oReader.ReadDouble()
            ' CType does not check that the integer names a defined member, so an unknown stored
            ' value is kept. CalculateCommissions then treats it as any value that is not percent.
            mnCommissionTypeStocks = CType(oReader.ReadInt32(), enuCalculationMethod)
            mnCommissionReferenceStocks = CType(oReader.ReadInt32(), enuCommissionReference)
            mbMaxCommissionEnabled = oReader.ReadBoolean()
            mdMaxCommission = oReader.ReadDouble()
            mnMaxCommissionType = CType(oReader.ReadInt32(), enuCalculationMethod)
            mbMinCommissionEnabled = oReader.ReadBoolean()
            mdMinCommission = oReader.ReadDouble()
            mbIncrementalCommissionEnabled = oReader.ReadBoolean()
            mdIncrementalCommission = oReader.ReadDouble()
            mnIncrementalCommissionType = CType(oReader.ReadInt32(), enuCalculationMethod)
            mnIncrementalCommissionLimit = oReader.ReadInt32()
            mdCommissionFunds = oReader.ReadDouble()
            mnCommissionTypeFunds = CType(oReader.ReadInt32(), enuCalculationMethod)
            mdCommissionOptionsPerTrade = oReader.ReadDouble()
            mdCommissionOptionsPerContract = oReader.ReadDouble()
            mdCommissionFutures = oReader.ReadDouble()
            mnCommissionTypeFutures = CType(oReader.ReadInt32(), enuCalculationMethod)
            mnCommissionReferenceFutures = CType(oReader.ReadInt32(), enuCommissionReference)
            mdSlippageStocks = oReader.ReadDouble()
            mnSlippageTypeStocks = CType(oReader.ReadInt32(), enuCalculationMethod)
            mdSlippageFunds = oReader.ReadDouble()
            mnSlippageTypeFunds = CType(oReader.ReadInt32(), enuCalculationMethod)
            mdSlippageOptions = oReader.ReadDouble()
            mnSlippageTypeOptions = CType(oReader.ReadInt32(), enuCalculationMethod)
            mdSlippageFutures = oReader.ReadDouble()
            mnSlippageTypeFutures = CType(oReader.ReadInt32(), enuCalculationMethod)
        End Sub

    End Class

End Namespace
