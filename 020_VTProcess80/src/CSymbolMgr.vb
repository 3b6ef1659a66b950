Option Strict Off
Option Explicit On
Imports VTBase80

''' <summary>
''' What the symbol objects (CSymbol) share: the field lists of the symbol tables, read once for
''' each table and symbol type.
''' </summary>
<ComClass(CSymbolMgr.ClassId, CSymbolMgr.InterfaceId)> _
Public Class CSymbolMgr

    Public Const ClassId As String = "BA85EDBE-78D8-4501-830E-3D0EFA9ABEFC"
    Public Const InterfaceId As String = "1466D304-5E4F-4728-AA9C-E826768914B4"

    Private ReadOnly mcolFields As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' The field names of a recordset as "|NAME1|NAME2|...|", upper case, so that a field is found
    ''' with InStr(list, "|" &amp; UCase(name) &amp; "|"). Empty for no recordset.
    ''' </summary>
    Public Function RecordsetFields(ByVal rs As dao.Recordset, ByVal nSymbolType As enuSymbolType) As String
        Dim sFields As String = Nothing
        Dim sKey As String

        If rs Is Nothing Then Return ""
        sKey = rs.Name & "|" & CInt(nSymbolType)
        SyncLock mcolFields
            If mcolFields.TryGetValue(sKey, sFields) Then Return sFields
            Dim oText As New System.Text.StringBuilder("|")
            For Each f As dao.Field In rs.Fields
                oText.Append(UCase(f.Name)).Append("|")
            Next
            sFields = oText.ToString()
            mcolFields(sKey) = sFields
        End SyncLock
        Return sFields
    End Function

    ''' <summary>
    ''' A symbol object closed its recordsets. The manager keeps no reference of its own to symbol
    ''' objects (only the field lists, which stay valid), so there is nothing of it to drop.
    ''' </summary>
    Public Sub RemoveSymbolObjectReference(ByVal oSymbol As CSymbol)
    End Sub

End Class
