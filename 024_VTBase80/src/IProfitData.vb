Imports System.Runtime.InteropServices


'IProfitData - Provide access to general data elements.
'   The implementation of this interface is general and should not
'   be overwriten
<Guid("73952ED0-63E7-4742-83A4-BDFB4DEC7618")> Public Interface IProfitData

    Property CurrencyIndicator() As enuGlobalCurrencyIndicator  'Local, US or FX indicator

    Property DefaultMargin() As Double      'Margin number if none was found

    Property DefaultExchangeRate() As Double   'ExchangeRate number if none was found

    Property PriceFactor() As Double       'Manual Price factor value (1,10,100 etc)

    ''' <summary>
    ''' PriceAdjustment is read-only and is set by Calculate. CalculateAdjustments requires it to be
    ''' set first.
    ''' </summary>
    ReadOnly Property PriceAdjustment() As Single   'Price Adjustment value for US bonds

    Property Leverage() As Double

    Property Pip() As Double

    Property Spread() As Double

    Property SymbolType() As enuSymbolType

    ''' <summary>
    ''' Margin and ExchangeRate are read-only. They change only through SetCalculatedFields,
    ''' SetMargin or SetExchangeRate.
    ''' </summary>
    ReadOnly Property Margin() As Double    'Current margin

    ReadOnly Property ExchangeRate() As Double    'Current local to US exchange rate

    '---------------------------------------------
    '  IsValide()
    '       Check if this instance has been initialized with the
    '       appropriate values (dates, prices, margin and echange rate).
    '       See SetCalculatedFields().
    '   Returns
    '           True if valid, false if not
    '----------------------------------------------
    Function IsValid() As Boolean
    ''' <summary>
    ''' IsMarginValid covers the margin alone, while IsValid covers dates, prices, margin and
    ''' exchange rate together.
    ''' </summary>
    ReadOnly Property IsMarginValid() As Boolean

    '------------------------------------------------------
    '  SetCalculatedFields()
    '  Sets all the internal data fields related to prices. The function
    '  Calculate MUST be called after calling the fields
    '  Fields set:
    '           dMargin         Margin
    '                   dExchangeRate   Local to US exchange rate
    '                   dPriceDate      Date ExchangeRate apply
    '
    '   dMargin         New Margin number
    '   dExchangeRate      New Exchange Rate
    '------------------------------------------------------
    Sub SetCalculatedFields(ByVal dMargin As Double, ByVal dExchangeRate As Double)

    '---------------------------------------------------
    '   Calculate()
    '       Calculate the following values:
    '       Leverage
    '       PriceAdjustment
    '       Pip
    '       PriceFactor
    '--------------------------------------------------
    Sub Calculate(ByVal nMarginRecord As Integer, ByVal dMarginPrice As Double, ByVal nExchangeRateRecord As Integer, ByVal dExchangeRatePrice As Double)

    '---------------------------------------------------
    '   SetMargin()
    '       Set the Margin Rate and associated date from one record.
    '   Arguments:
    '           nRecord - (in) Record including the desired
    '                   margin date/rate
    '           dExchangeRate - (in) Rate correponding to the select record
    '   Return False if no rate was found
    '--------------------------------------------------
    Function SetMargin(ByVal nRecord As Integer, ByVal dExchangeRate As Double) As Boolean
    ''' <summary>
    ''' This is the Date overload of SetMargin, which locates the margin by date instead of record
    ''' number. It also returns False when no rate is found. In COM it appears under a suffixed
    ''' name.
    ''' </summary>
    Function SetMargin(ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean

    '---------------------------------------------------
    '   SetExchangeRate()
    '       Set the Exchange Rate and associated date from one record.
    '   Arguments:
    '           nRecord - (in) Record including the desired
    '                   conversion rate/date
    '   Return False if no date/rate was found
    '--------------------------------------------------
    Function SetExchangeRate(ByVal nRecord As Integer, ByVal dExchangeRate As Double) As Boolean
    ''' <summary>
    ''' This is the Date overload of SetExchangeRate, which locates the rate by date instead of
    ''' record number. It returns False when none is found. In COM it appears under a suffixed name.
    ''' </summary>
    Function SetExchangeRate(ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean

    '###################################################
    'Calculations related to option adjustments
    'PriceAdjustment and Leverage must be set before calling this function 
    '***************************************************
    '--------------------------------------------------------------------
    '   CalculateAdjustments
    '       Calculate the Price and Factor Adjustments for Option, par value
    '       and Price Leverage.
    '
    '   fClose      Single      Price close
    '--------------------------------------------------------------------
    Sub CalculateAdjustments(ByVal fClose As Single)
End Interface
