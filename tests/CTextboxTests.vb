Public Class CTextboxTests
    <Fact>
    Public Sub RoundsAmountsStripsApostrophesAndTellsWhetherAVisitChangedTheText()
        Dim remarks As New ObtaTra.CTextbox
        Dim amount As New ObtaTra.CTextbox With {.TextType = 2}
        Dim last As New TextBox
        Run(Async Function(form)
                ' Mono's SendKeys types no apostrophe, so it stands in the box as if pasted.
                remarks.Controls(0).Text = "it's"
                Await Type("{ENTER}")
                Assert.Equal("its", remarks.Text)
                Assert.True(remarks.TextValueChanged)
                Await Type("3.14159{ENTER}")
                Assert.Equal("3.14", amount.Text)
                Assert.True(last.Focused)
                Await Type("+{TAB}{TAB}")
                Assert.False(amount.TextValueChanged)
                ' Where the culture writes a decimal comma, a second visit still reads the rounded amount
                ' whole. The culture is set from the box's own event, in the thread's context.
                AddHandler amount.GotFocus, Sub() Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
                Await Type("+{TAB}3.14159{ENTER}")
                Await Type("+{TAB}{TAB}")
                Assert.Equal("3.14", amount.Text)
            End Function, remarks, amount, last)
    End Sub
End Class
