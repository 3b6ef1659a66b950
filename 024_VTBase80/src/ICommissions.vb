''' <summary>
''' Holds commission and slippage settings per asset class and computes the charge for a fill.
''' Stocks get a base amount with a method and reference, plus maximum, minimum and incremental
''' amounts, each with its own Enabled flag; the incremental amount also has a limit. Funds have an
''' amount and method, futures add a reference, and options have per-trade and per-contract amounts.
''' Each class has its own slippage amount and method. CalculateCommissions returns a Double from
''' profit data, symbol type, quantity, price and an entry flag.
''' </summary>
Public Interface ICommissions

#Region " Properties "
#Region " Commission Stocks "
    Property CommissionStocks() As Double
    Property CommissionTypeStocks() As enuCalculationMethod
    Property CommissionReferenceStocks() As enuCommissionReference

    Property MaxCommissionEnabled() As Boolean
    Property MaxCommission() As Double
    Property MaxCommissionType() As enuCalculationMethod

    Property MinCommissionEnabled() As Boolean
    Property MinCommission() As Double

    Property IncrementalCommissionEnabled() As Boolean
    Property IncrementalCommission() As Double
    Property IncrementalCommissionType() As enuCalculationMethod
    Property IncrementalCommissionLimit() As Integer
#End Region
    Property CommissionFunds() As Double
    Property CommissionTypeFunds() As enuCalculationMethod


#Region " Commission Options "
    Property CommissionOptionsPerTrade() As Double
    Property CommissionOptionsPerContract() As Double

#End Region

#Region " Commission Futures "
    Property CommissionFutures() As Double
    Property CommissionTypeFutures() As enuCalculationMethod
    Property CommissionReferenceFutures() As enuCommissionReference

#End Region

#Region " Slippage "
    Property SlippageStocks() As Double
    Property SlippageTypeStocks() As enuCalculationMethod
    Property SlippageFunds() As Double
    Property SlippageTypeFunds() As enuCalculationMethod

    Property SlippageOptions() As Double
    Property SlippageTypeOptions() As enuCalculationMethod
    Property SlippageFutures() As Double
    Property SlippageTypeFutures() As enuCalculationMethod

#End Region
#End Region

#Region " Methods "
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    Sub SetCommissions(ByVal oCommissions As ICommissions)
    Function CalculateCommissions(ByVal oProfitData As IProfitData, ByVal nSymbolType As enuSymbolType, ByVal dQuantity As Double, ByVal dPrice As Double, ByVal bEntry As Boolean) As Double
#End Region

End Interface
