''' <summary>View > Fulcrum Manager: the fulcrum manager's fulcrums (ID and state).</summary>
Friend Class frmFulcrums
    Inherits Form

    Friend Sub New(ByVal colFulcrums As SortedList)
        Text = TL("Fulcrum Manager")
        ClientSize = New Drawing.Size(300, 200)
        Dim lvwFulcrums As ListView = Place(Me, New ListView, "", 10, 10, 280, 180)
        lvwFulcrums.View = View.Details
        lvwFulcrums.Columns.Add(TL("Fulcrum"), 120)
        lvwFulcrums.Columns.Add(TL("State"), 150)
        ' Rows follow the SortedList's key order, and each value must be an IFulcrum for the loop
        ' conversion to succeed.
        For Each oFulcrum As IFulcrum In colFulcrums.Values
            lvwFulcrums.Items.Add(New ListViewItem({CStr(oFulcrum.FulcrumID), oFulcrum.State.ToString}))
        Next
    End Sub

End Class
