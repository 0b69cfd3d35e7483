''' <summary>
''' Tests the combo boxes by keystrokes in a hosted form, reaching into their child controls where
''' keys alone show too little. CComboBox holds an inner ComboBox and TextBox, found through
''' Controls. Datacombo shows the DisplayMember column and gives the ValueMember column as
''' SelectedValue.
''' </summary>
Public Class CComboBoxTests
    <Fact>
    Public Sub LeavingWithNoChoiceTakesTheFirstItemAndAnEmptyListTakesNoKeys()
        Dim unit As New ObtaTra.CComboBox
        unit.Items.AddRange({"Nos", "Kg", "Litre"})
        Dim empty As New ObtaTra.CComboBox
        Dim last As New TextBox
        Run(Async Function(form)
                ' Leaving with nothing chosen fills in the first item, Nos.
                Await Type("{TAB}")
                Assert.Equal("Nos", unit.Text)
                ' Focus is now in the empty box, and letters typed there leave it blank.
                Await Type("abc")
                Assert.Equal("", empty.Text)
                ' Enter still moves on from an empty list.
                Await Type("{ENTER}")
                Assert.True(last.Focused)
            End Function, unit, empty, last)
    End Sub

    <Fact>
    Public Sub AKeyThatOpensTheListTypesNoLetterOfItsOwn()
        Dim unit As New ObtaTra.CComboBox
        unit.Items.AddRange({"Tea", "Salt", "Banana", "(None)"})
        Run(Async Function(form)
                ' Space opens the list and shows the first item, with no space typed into the
                ' text.
                Await Type(" ")
                Assert.True(unit.Controls.OfType(Of ComboBox)().Single().DroppedDown)
                Assert.Equal("Tea", unit.Text)
                ' A letter picks the item it starts, here Banana.
                Await Type("b")
                Assert.Equal("Banana", unit.Text)
                ' A parenthesis picks its item too. Mono's SendKeys cannot type one, so the box is
                ' handed the key press that typing it gives.
                Await Type("{TAB}+{TAB}")
                Dim box = unit.Controls.OfType(Of TextBox)().Single()
                ' Calls the protected OnKeyPress through reflection, since it cannot be called
                ' from outside the control.
                GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(box, {New KeyPressEventArgs("("c)})
                ' Gives the form time to handle what the key press set off before the text is
                ' read.
                Await Task.Delay(300)
                Assert.Equal("(None)", unit.Text)
            End Function, unit, New TextBox)
    End Sub
End Class

Public Class DatacomboTests
    Private Shared Function Parties() As ObtaTra.Datacombo
        Dim table = CodeNames("P01", "Anand Traders", "P02", "Bharat Stores", "P03", "Chetan & Sons")
        Return New ObtaTra.Datacombo With {.DisplayMember = "Name", .ValueMember = "Code", .DataSource = table}
    End Function

    <Fact>
    Public Sub ShowsTheChosenRowsNameAndGivesItsCode()
        Dim party = Parties()
        Dim last As New TextBox
        Run(Async Function(form)
                Await Type(" ")
                Assert.True(party.Controls.OfType(Of ComboBox)().Single().DroppedDown)
                ' Two Downs from the first row reach the third, and Enter takes it and moves on.
                Await Type("{DOWN}{DOWN}{ENTER}")
                Assert.Equal("Chetan & Sons", party.Text)
                Assert.Equal("P03", party.SelectedValue)
                Assert.True(last.Focused)
            End Function, party, last)

        ' A typed name and Enter take the first row that the name starts.
        Dim typed = Parties()
        Dim after As New TextBox
        Run(Async Function(form)
                ' Typed on its own, without the list opened first.
                Await Type("b")
                Await Type("{ENTER}")
                Assert.Equal("Bharat Stores", typed.Text)
                Assert.Equal("P02", typed.SelectedValue)
                Assert.True(after.Focused)
            End Function, typed, after)
    End Sub
End Class
