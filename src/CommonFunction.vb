Public Class CommonFunction
    Public Shared Sub ListViewAddNewItem(LV As System.Windows.Forms.ListView, COUNTER As Double)
        Dim LI As System.Windows.Forms.ListViewItem
        LI = LV.Items.Add(COUNTER)
        ' Adds one empty sub-item per column after the counter text.
        For I As Double = 1 To LV.Columns.Count
            LI.SubItems.Add("")
        Next
    End Sub
End Class
