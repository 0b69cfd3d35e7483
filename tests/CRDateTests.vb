''' <summary>
''' Tests the date box both by typing into a hosted form and by calling ReturnDate and ChkDate
''' directly, all under the en-GB culture that Run sets. Each typed entry is sent with Type, which
''' waits for the form to handle it. Shift+Tab steps back from the trailing TextBox to re-enter the
''' box. MessageWatch closes the modal message boxes and keeps their text, so each refusal can be
''' checked by its wording.
''' </summary>
Public Class CRDateTests
    <Fact>
    Public Sub RebuildsTypedDatesAndRefusesAnImpossibleOne()
        Dim billDate As New ObtaTra.CRDate
        Dim last As New TextBox
        Dim cancelled As Boolean
        ' Keeps the Validating outcome, so the refused entry at the end can be shown to hold the
        ' box.
        AddHandler billDate.Validating, Sub(sender, e) cancelled = e.Cancel
        Run(Async Function(form)
                ' Six digits are read as day, month and two-digit year: 15, 06, 24 become
                ' 15/06/2024.
                Await Type("150624{ENTER}")
                Assert.Equal("15/06/2024", billDate.Text)
                ' Dots also separate the parts, and the one-digit day and month are padded to 01
                ' and 02.
                Await Type("+{TAB}1.2.2023{ENTER}")
                Assert.Equal("01/02/2023", billDate.Text)
                ' The missing year comes from the date the box held.
                Await Type("+{TAB}15-06{ENTER}")
                Assert.Equal("15/06/2023", billDate.Text)
                Using box As New MessageWatch
                    ' 3102 reads as day 31 of month 02, which February lacks, so the box is
                    ' emptied and leaving it is cancelled.
                    Await Type("+{TAB}3102{ENTER}")
                    Assert.Equal("Date Format Is Wrong.", box.Said)
                End Using
                Assert.Equal("", billDate.Text)
                Assert.True(cancelled)
            End Function, billDate, last)
    End Sub

    <Fact>
    Public Sub FollowsASetFinancialYear()
        Dim billDate As New ObtaTra.CRDate With {.FinYear = "2023"}
        Dim last As New TextBox
        Run(Async Function(form)
                ' With FinYear 2023, a date with no year takes its year from that financial year:
                ' February goes to 2024 and June to 2023.
                Await Type("15/02{ENTER}")
                Assert.Equal("15/02/2024", billDate.Text)
                Await Type("+{TAB}15/06{ENTER}")
                Assert.Equal("15/06/2023", billDate.Text)
            End Function, billDate, last)
    End Sub

    <Fact>
    Public Sub ReturnDateFillsBlankAndZeroPartsAndMovesOnlyADefaultedYear()
        Dim control As New ObtaTra.CRDate
        Run(Function(form)
                ' A blank part stays blank only when AllowBlank is set; otherwise it becomes
                ' today.
                Assert.Equal("", control.ReturnDate("", AllowBlank:=True))
                Assert.Equal(Format(Now, "dd/MM/yyyy"), control.ReturnDate(""))
                ' The 00 day takes the second argument, 09, while the written month and year stand
                ' over 01 and 2020.
                Assert.Equal("09/07/2024", control.ReturnDate("00/07/2024", "09", "01", "2020"))
                Assert.Equal("15/02/2024", control.ReturnDate("15/02", strFinYear:="2023"))
                Assert.Equal("15/06/2023", control.ReturnDate("15/06", strFinYear:="2023"))
                ' A written year is kept even when a financial year is set.
                Assert.Equal("15/02/2020", control.ReturnDate("15/02/2020", strFinYear:="2023"))
                Return Task.CompletedTask
            End Function)
    End Sub

    <Fact>
    Public Sub ChkDateNamesWhatIsWrongAndAcceptsBlankOnlyWhenAllowed()
        Dim control As New ObtaTra.CRDate
        Run(Async Function(form)
                Using box As New MessageWatch
                    ' Each pair is an input and the exact message ChkDate must show for it.
                    For Each refusal In {("1/1/2024", "Date Format Is Wrong."), ("32/01/2024", "Day Is Wrong."),
                                         ("15/13/2024", "Month Is Wrong."), ("15/06/1899", "Year Is Wrong."),
                                         ("31/02/2024", "Invalid Date."), ("", "Date Format Is Wrong.")}
                        ' Cleared each time, so a message left over from the previous input cannot
                        ' pass.
                        box.Said = Nothing
                        Assert.False(control.ChkDate(refusal.Item1))
                        Assert.Equal(refusal.Item2, box.Said)
                    Next
                    box.Said = Nothing
                    Assert.True(control.ChkDate("", True))
                    Assert.True(control.ChkDate("__/__/____", True))
                    Assert.True(control.ChkDate("15/06/2024"))
                    ' Two timer ticks, so any box the accepted dates opened would have been
                    ' caught.
                    Await Task.Delay(200)
                    Assert.Null(box.Said)
                End Using
            End Function)
    End Sub
End Class
