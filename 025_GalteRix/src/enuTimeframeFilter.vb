''' <summary>
''' enuAll is 0, the default; the others follow as 1 to 3.
''' </summary>
Public Enum enuTimeframeFilter
    enuAll = 0              ' Returns all symbol families
    enuAllIntraday          ' Returns all symbol families that allow intraday minute data
    enuAllEndOfDay          ' Returns all symbol families that allow daily, weekly and monthly data
    enuSpecific             ' Returns all symbol families that allow history of a specific timeframe and periodicity
End Enum
