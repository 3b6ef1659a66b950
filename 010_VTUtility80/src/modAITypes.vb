''' <summary>
''' The kinds of AI (probe) inputs: the signal direction an input stands for and how its value is
''' measured.
''' </summary>
Public Module modAITypes

    Public Enum enuAISignalType
        None = 0
        [Long] = 1
        [Short] = 2
        ' The names the voting engine (018) uses for these values:
        aiLong = [Long]
        enuAISignalTypeBuy = [Long]
        aiShort = [Short]
        enuAISignalTypeSell = [Short]
    End Enum

    ''' <summary>
    ''' Value: a plain number; Bin: the index of the bin the value falls in; HT_NoBitOp: a true or
    ''' false test that is not combined bitwise.
    ''' </summary>
    Public Enum enuAIMeasurementType
        Value = 0
        Bin = 1
        HT_NoBitOp = 2
        ' The names the voting engine (018) uses for these values:
        aiBoolean = HT_NoBitOp
        aiValue = Value
        aiRange = Bin
        ' and, in the GA block's form, by how many states each has (on/off, three, the bins):
        enuScale = HT_NoBitOp
        enuPercent = Bin
        enuPrice = Value
        enuValue = Value
        ' A value the GA cuts into zones:
        aiZone = 3
    End Enum

End Module
