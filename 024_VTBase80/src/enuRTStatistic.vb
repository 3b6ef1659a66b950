'--------------------------------------------------------------------------------------------------
''' <summary>
''' Values start at 1, so a zero value matches no statistic. The trailing comments give the value
''' type each field carries: UINT for prices and sizes, a variant string for exchanges and times.
''' </summary>
<Global.System.Runtime.InteropServices.Guid("B77C259B-2B9F-4A8D-A656-BDE4F69983A3")> Public Enum enuRTStatistic
    enuRTOpen = 1                    'UINT
    enuRTHigh = 2                    'UINT
    enuRTLow = 3                     'UINT
    enuRTLast = 4                    'UINT
    enuRTPrevClose = 5               'UINT
    enuRTBid = 6                     'UINT
    enuRTAsk = 7                     'UINT
    enuRTVolume = 8                  'UINT
    enuRTOpenInt = 9                 'UINT
    enuRTTradeSize = 10              'UINT
    enuRTBidSize = 11                'UINT
    enuRTAskSize = 12                'UINT
    enuRTBidExchange = 13            'Variant string
    enuRTAskExchange = 14            'Variant 5 character string
    enuRTTradeTime = 15              'Variant 5 character string
    enuRT52WeekHigh = 16             'UINT
    enuRT52WeekLow = 17              'UINT
    enuRTNet = 18                    'UINT
    enuRTNetPct = 19                 'UINT
    enuRTBidIndicator = 20           'Variant string
    enuRTBidTime = 21                'Variant 5 character string
    enuRTAskTime = 22                'Variant 5 character string
End Enum
