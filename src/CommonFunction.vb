Public Class CommonFunction
    Public Shared Sub ListViewAddNewItem(LV As System.Windows.Forms.ListView, COUNTER As Double)
        Dim LI As System.Windows.Forms.ListViewItem
        LI = LV.Items.Add(COUNTER)
        ' The counter text fills the first column; each further column gets an empty sub-item.
        For I As Double = 2 To LV.Columns.Count
            LI.SubItems.Add("")
        Next
    End Sub
End Class
