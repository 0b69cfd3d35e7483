''' <summary>
''' Hosts every ObtaTra control on one form, as a caller's program would, and prints what a caller
''' reads back on saving when the form closes.
''' </summary>
Module Program
    Sub Main()
        ' The day-first regional setting that CRDate is written for.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-GB")
        Application.Run(New ExampleForm())
    End Sub
End Module

Public Class ExampleForm
    Inherits Form

    Private ReadOnly Remarks As New CTextbox With {.Name = "Remarks"}
    Private ReadOnly Amount As New CTextbox With {.Name = "Amount", .TextType = 2}
    Private ReadOnly BillDate As New CRDate With {.Name = "BillDate", .FinYear = "2023"}
    Private ReadOnly Unit As New CComboBox With {.Name = "Unit"}
    Private ReadOnly Party As New Datacombo With {.Name = "Party"}
    Private ReadOnly Item As New DataList With {.Name = "Item"}

    Public Sub New()
        Text = "ObtaTra example"
        ClientSize = New Drawing.Size(330, 230)
        Unit.Items.AddRange({"Nos", "Kg", "Litre", "Metre", "Box"})

        Party.DisplayMember = "Name"
        Party.ValueMember = "Code"
        Party.DataSource = CodeNames("P01", "Anand Traders", "P02", "Bharat Stores", "P03", "Chetan & Sons")

        Item.DisplayMember = "Name"
        Item.ValueMember = "Code"
        Dim items As New DataSet()
        items.Tables.Add(CodeNames("I01", "Rice (Basmati)", "I02", "Sugar", "I03", "Tea - Assam", "I04", "Salt"))
        Item.DataSource = items

        Dim fields As Control() = {Remarks, Amount, BillDate, Unit, Party, Item}
        For i As Integer = 0 To fields.Length - 1
            Controls.Add(New Label With {.Text = fields(i).Name, .Location = New Drawing.Point(12, 15 + i * 35), .AutoSize = True})
            fields(i).Location = New Drawing.Point(100, 12 + i * 35)
            fields(i).Width = 200
            fields(i).TabIndex = i
            Controls.Add(fields(i))
        Next
    End Sub

    ''' <summary>A (Code, Name) table of the given code and name pairs, as a caller reads from its database.</summary>
    Private Shared Function CodeNames(ParamArray pairs As String()) As DataTable
        Dim table As New DataTable()
        table.Columns.Add("Code")
        table.Columns.Add("Name")
        For i As Integer = 0 To pairs.Length - 1 Step 2
            table.Rows.Add(pairs(i), pairs(i + 1))
        Next
        Return table
    End Function

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        Console.WriteLine("Remarks=" & Remarks.Text)
        Console.WriteLine("Amount=" & Amount.Text)
        Console.WriteLine("BillDate=" & BillDate.Text)
        Console.WriteLine("Unit=" & Unit.Text)
        Console.WriteLine("Party=" & Convert.ToString(Party.SelectedValue))
        Console.WriteLine("Item=" & Item.SelectedValue)
        MyBase.OnFormClosed(e)
    End Sub
End Class
