''' <summary>
''' Tests DataList, whose DataSource is a DataSet holding one Code and Name table. Typing a letter
''' opens a modal window titled Select, with a ListView of rows and a search TextBox that filters
''' them. Enter takes the first shown row back into the list, setting its text and code.
''' SearchWindow finds that window and gives it the keyboard, since Xvfb has no window manager to do
''' so. Leaving with nothing chosen shows the message empty and cancels validation.
''' </summary>
Public Class DataListTests
    Private Shared Function Items() As ObtaTra.DataList
        Dim data As New DataSet()
        data.Tables.Add(CodeNames("I01", "Rice (Basmati)", "I02", "Abc1 Soap", "I03", "Sugar"))
        Return New ObtaTra.DataList With {.DisplayMember = "Name", .ValueMember = "Code", .DataSource = data}
    End Function

    ''' <summary>The search window the list opened, given the keyboard.</summary>
    Private Shared Function SearchWindow() As Form
        ' The search window opened last, so it is the newest open form, ahead of the hosting one.
        Dim window As Form = Application.OpenForms.Cast(Of Form)().Last()
        Assert.Equal("Select", window.Text)
        GiveKeyboard(window)
        Return window
    End Function

    Private Shared Function Names(window As Form) As String()
        ' The second column, which the assertions compare with names.
        Return window.Controls.OfType(Of ListView)().Single().Items.Cast(Of ListViewItem)().Select(Function(row) row.SubItems(1).Text).ToArray()
    End Function

    <Fact>
    Public Sub ShowsTheNameOfACodeInAnyCase()
        Dim item = Items()
        ' A lower-case code still finds I03, and SelectedValue then gives the code as stored.
        item.SelectedValue = "i03"
        Assert.Equal("Sugar", item.Text)
        Assert.Equal("I03", item.SelectedValue)
    End Sub

    <Fact>
    Public Sub SearchWindowFiltersFallsBackAndTakesTheFirstRowOnEnter()
        Dim item = Items()
        Dim last As New TextBox
        Run(Async Function(form)
                ' The letter opens the window unfiltered, with all three rows in table order.
                Await Type("s")
                Dim window = SearchWindow()
                Assert.Equal({"Rice (Basmati)", "Abc1 Soap", "Sugar"}, Names(window))
                Dim search = window.Controls.OfType(Of TextBox)().Single()
                ' Only Abc1 Soap is left, although the dots, dash, spaces and brackets do not
                ' appear in its name.
                search.Text = "a.b-c (1)"
                Assert.Equal({"Abc1 Soap"}, Names(window))
                ' No name starts with SUGX, so the search text is cut back to SUG, which still
                ' matches Sugar.
                search.Text = "SUGX"
                Assert.Equal("SUG", search.Text)
                Assert.Equal({"Sugar"}, Names(window))
                Await Type("{ENTER}")
                Assert.Equal("Sugar", item.Text)
                Assert.Equal("I03", item.SelectedValue)
                ' The form is the user's again, and a second search works.
                Assert.True(form.Enabled)
                ' Closing the search window left the keyboard nowhere, so the form is given it
                ' again before the second search.
                GiveKeyboard(form)
                item.Focus()
                ' r keeps only Rice (Basmati), so Enter takes I01.
                Await Type("r")
                SearchWindow()
                Await Type("{ENTER}")
                Assert.Equal("I01", item.SelectedValue)
            End Function, item, last)

        ' Up in an empty list, where no row has focus, goes back to the search box.
        Dim none As New DataSet()
        ' With no pairs, CodeNames gives the two columns and no rows.
        none.Tables.Add(CodeNames())
        Dim empty As New ObtaTra.DataList With {.DisplayMember = "Name", .ValueMember = "Code", .DataSource = none}
        Run(Async Function(form)
                Await Type("s")
                Dim window = SearchWindow()
                ' Up with no focused row returns focus to the search box, checked before Enter
                ' closes the window.
                Await Type("{DOWN}{UP}")
                Dim backInSearch = window.Controls.OfType(Of TextBox)().Single().Focused
                ' Enter on the empty list shows a message, which MessageWatch closes.
                Using New MessageWatch
                    Await Type("{ENTER}")
                End Using
                Assert.True(backInSearch)
            End Function, empty, New TextBox)
    End Sub

    <Fact>
    Public Sub RefusesToBeLeftWithNothingChosen()
        Dim item = Items()
        Dim cancelled As Boolean
        AddHandler item.Validating, Sub(sender, e) cancelled = e.Cancel
        Run(Async Function(form)
                Using box As New MessageWatch
                    ' Tab with no row chosen is refused: the message is empty, and Validating is
                    ' cancelled.
                    Await Type("{TAB}")
                    Assert.Equal("empty", box.Said)
                End Using
                Assert.True(cancelled)
            End Function, item, New TextBox)
    End Sub
End Class

Public Class EventTests
    <Fact>
    Public Sub DataListAndCRDateRaiseTheirKeyTextAndValidatingEvents()
        Dim billDate As New ObtaTra.CRDate
        Dim item As New ObtaTra.DataList
        Dim heard As New List(Of String)
        AddHandler billDate.Keydown, Sub() heard.Add("date Keydown")
        AddHandler item.Keydown, Sub() heard.Add("list Keydown")
        AddHandler item.Keypress, Sub() heard.Add("list Keypress")
        AddHandler item.TextChanged, Sub() heard.Add("list TextChanged")
        AddHandler item.Validating, Sub() heard.Add("list Validating")
        Run(Async Function(form)
                Await Type("1{ENTER}")
                item.Text = "Sugar"
                Using New MessageWatch
                    Await Type("{ENTER}{TAB}")
                End Using
                ' Distinct collapses repeated events, so the order checked is that in which each
                ' kind was first heard.
                Assert.Equal({"date Keydown", "list TextChanged", "list Keydown", "list Keypress", "list Validating"}, heard.Distinct())
            End Function, billDate, item, New TextBox)
    End Sub
End Class

Public Class CommonFunctionTests
    <Fact>
    Public Sub ListViewAddNewItemFillsEachColumnTheCounterFirst()
        Dim list As New ListView
        list.Columns.Add("Code")
        list.Columns.Add("Description")
        ' The counter 7 fills the first column, and every other column is left blank.
        ObtaTra.CommonFunction.ListViewAddNewItem(list, 7)
        Dim row = Assert.Single(list.Items.Cast(Of ListViewItem)())
        Assert.Equal({"7", ""}, row.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(part) part.Text))
    End Sub
End Class
