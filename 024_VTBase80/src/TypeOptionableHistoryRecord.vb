Public Structure TypeOptionableHistoryRecord
    Dim dDate As Date
End Structure
