''' <summary>
''' Wraps a single text box as a date entry control that takes loose input such as 150324 or 5-3 and
''' rewrites it as dd/MM/yyyy. On focus the box is highlighted and the day, month and year it
''' already shows are saved as defaults. On Validating, ReturnDate rebuilds the text from what was
''' typed, those defaults, the optional financial year and today's date. ChkDate then checks the
''' result and cancels validation, keeping focus here, if the date is rejected. Enter and the arrow
''' keys move focus, and the box's focus, key, text and validation events are raised again through
''' the control's own events.
''' </summary>
Public Class CRDate
    Private m_GotFocusColor As System.Drawing.Color = System.Drawing.Color.LightCyan
    Private m_LostFocusColor As System.Drawing.Color = System.Drawing.Color.White

    Private Sub CRDate_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Copies the inner box's font and size onto the control so both match before first
        ' display.
        MyBase.Font = TextBox1.Font
        Me.Height = TextBox1.Height
        Me.Width = TextBox1.Width
        TextBox1.BackColor = m_LostFocusColor
    End Sub
    ''' <summary>
    ''' Back color lives only on the inner text box, so reading it returns whatever focus color is
    ''' currently shown.
    ''' </summary>
    Public Overrides Property BackColor() As System.Drawing.Color
        Get
            Return TextBox1.BackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            TextBox1.BackColor = Value

        End Set
    End Property
    Public Event TextChanged(ByVal sender As Object, ByVal e As Object)


    ''' <summary>
    ''' Parts captured from the text on focus; Validating hands them to ReturnDate as defaults for
    ''' any part left out or zero.
    ''' </summary>
    Dim m_DefaultDay, m_DefaultMonth, m_DefaultYear As String

    Public Event GotFocus(ByVal sender As Object, ByVal e As Object)

    Public Event LostFocus(ByVal sender As Object, ByVal e As Object)
    Public Event Validating(ByVal sender As Object, ByVal e As Object)
    Public Event Keydown(ByVal sender As Object, ByVal e As Object)

    Private Const m_def_AllowBlank As Boolean = False
    Dim m_AllowBlank As Boolean
    ''' <summary>
    ''' When this holds a positive number, a missing year is taken from it instead of the default
    ''' year; see ReturnDate.
    ''' </summary>
    Private m_FinYear As String
    Public Property AllowBlank As Boolean
        Get
            Return m_AllowBlank
        End Get

        Set(ByVal Value As Boolean)

            m_AllowBlank = Value
        End Set

    End Property
    Public Property FinYear As String
        Get
            Return m_FinYear
        End Get

        Set(ByVal Value As String)

            m_FinYear = Value
        End Set

    End Property
    Public Property Font() As System.Drawing.Font
        Get
            Return TextBox1.Font
        End Get

        Set(ByVal Value As System.Drawing.Font)
            TextBox1.Font = Value
        End Set
    End Property
    Public Property Gotfocuscolor() As System.Drawing.Color
        Get
            Return m_GotFocusColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_GotFocusColor = Value
        End Set
    End Property
    Public Property Lostfocuscolor() As System.Drawing.Color
        Get
            Return m_LostFocusColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_LostFocusColor = Value
        End Set
    End Property
    Private Sub TextBox1_GotFocus(sender As Object, e As EventArgs) Handles TextBox1.GotFocus
        TextBox1.BackColor = m_GotFocusColor
        TextBox1.SelectAll()
        Dim MStr
        ' Splitting "15/03/2024" gives three parts; an empty box gives one empty part, so the day
        ' default becomes empty and ReturnDate falls back to today.
        MStr = Split(TextBox1.Text, "/")
        For I As Integer = 0 To UBound(MStr)
            Select Case I
                Case 0
                    m_DefaultDay = MStr(I)
                Case 1
                    m_DefaultMonth = MStr(I)
                Case 2
                    m_DefaultYear = MStr(I)
            End Select
        Next
        ' Colour and selection are applied again after the event, so a handler cannot leave them
        ' changed.
        RaiseEvent GotFocus(sender, e)
        TextBox1.BackColor = m_GotFocusColor
        TextBox1.SelectAll()
 
    End Sub

    Private Sub TextBox1_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBox1.KeyDown
        ' Enter and Down move focus forward with a Tab keystroke, and Up moves it back with
        ' Shift+Tab; the KeyDown event is still raised afterwards.
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Down Then
            SendKeys.Send("{tab}")
        ElseIf e.KeyCode = Keys.Up Then
            SendKeys.Send("+{tab}")
        End If
        RaiseEvent Keydown(sender, e)
    End Sub

    Public Property Text() As String

        Get
            Return TextBox1.Text
        End Get

        Set(ByVal Value As String)
            TextBox1.Text = Value
        End Set
    End Property

    Private Sub TextBox1_LostFocus(sender As Object, e As EventArgs) Handles TextBox1.LostFocus
        TextBox1.BackColor = m_LostFocusColor
        RaiseEvent LostFocus(sender, e)
    End Sub

    Private Sub TextBox1_Resize(sender As Object, e As EventArgs) Handles TextBox1.Resize
        Me.Height = TextBox1.Height


    End Sub

    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
        RaiseEvent TextChanged(sender, e)
    End Sub

    Private Sub CRDate_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Width flows from the control to the box, but height always follows the box, so the
        ' control cannot be made taller than one line of text.
        TextBox1.Width = Me.Width
        Me.Height = TextBox1.Height
    End Sub

    Private Sub TextBox1_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TextBox1.Validating
        ' Rewrites the text first, so ChkDate sees the normalised dd/MM/yyyy form, or an empty
        ' string if ReturnDate could not build a date.
        TextBox1.Text = ReturnDate(TextBox1.Text, m_DefaultDay, m_DefaultMonth, m_DefaultYear, m_AllowBlank, m_FinYear)
        ' Cancelling keeps focus in the box until a valid date, or an allowed blank, is entered.
        If ChkDate(TextBox1.Text, m_AllowBlank) = False Then e.Cancel = True
        RaiseEvent Validating(sender, e)
    End Sub

    Public Function ReturnDate(ByVal strDateString As String, Optional ByVal strDefaultDay As String = "", Optional ByVal strDefaultMonth As String = "", Optional ByVal strDefaultYear As String = "", Optional ByVal AllowBlank As Boolean = False, Optional strFinYear As String = "") As String
        'Purpose:   Takes numbers with or without dividing separation, evaluates and 
        '           returns a date string. Will allow defaults to be entered, otherwise
        '           will default to current day, current month and current year.
        '
        'Inputs:    strDateString      The dirty date entry string
        '           strDefaultDay      Day to used if defaulting (optional)
        '           strDefaultMonth    Month to used if defaulting (optional)
        '           strDefaultYeart    Year to used if defaulting (optional)
        '
        'Example:   txtDate.Text = ReturnDate(txtDate.Text, 1, 12, 2000)
        Dim I As Integer
        Dim sD, sM, sY As String
        Dim strTemp As Object
        ReturnDate = ""
        ' Any failure, such as CDate rejecting 31/02/2024, falls into the empty Catch and the
        ' function returns the empty string set just above.
        Try
            ' An empty entry stays empty only when blanks are allowed; otherwise it becomes a full
            ' date built from the defaults.
            If strDateString = "" And AllowBlank = True Then
                ReturnDate = ""
            Else
                If strDefaultDay = "" Then strDefaultDay = Now.Day
                If strDefaultMonth = "" Then strDefaultMonth = Month(Now.Date)
                If strDefaultYear = "" Then strDefaultYear = Year(Now.Date)

                ' Convert some separators to forward slash

                strDateString = Replace(Replace(strDateString, ".", "/"), "-", "/")


                ' Re-construct the string into ddmmyyyy form to allow for missing
                ' separators e.g. in form of ddmmyy, dmmyy, ddmyy, dmyy, ddmm, dmm

                sD = ""
                sM = ""
                sY = ""

                ' Digits only are cut by position: "150324" gives day 15, month 03, year 24, and
                ' "1503" gives day 15 and month 03 with no year. The year is read from characters
                ' 5 to 8.
                If IsNumeric(strDateString) Then
                    For I = 1 To Len(strDateString)
                        Select Case I
                            Case 1 To 2
                                sD = sD & Mid(strDateString, I, 1)
                            Case 3 To 4
                                sM = sM & Mid(strDateString, I, 1)
                            Case 5 To 8
                                sY = sY & Mid(strDateString, I, 1)
                        End Select
                    Next I
                Else

                    ' With separators, the first three parts are day, month and year in that
                    ' order, and further parts are ignored; "5/3" gives day 5, month 3 and no
                    ' year.
                    strTemp = Split(strDateString, "/")

                    For I = 0 To UBound(strTemp)
                        Select Case I
                            Case 0
                                sD = sD & strTemp(I)
                            Case 1
                                sM = sM & strTemp(I)
                            Case 2
                                sY = sY & strTemp(I)
                        End Select
                    Next I
                End If

                ' If any values are zero, or missing - set their defaults

                If Val(sD) = 0 Then sD = strDefaultDay
                ' A part that is missing or reads as zero, such as "00", takes its default, so
                ' "15" alone keeps the month and year shown when the box got focus.
                If Val(sM) = 0 Then sM = strDefaultMonth
                If Val(sY) = 0 Then
                    sY = strDefaultYear

                    ' With financial year 2023, months 1 to 3 get year 2024 and later months get
                    ' 2023. Year 24 from "150324" is nonzero, so it is handed to CDate, whose
                    ' parsing follows the current culture.
                    If Val(strFinYear) > 0 Then
                        If sM <= 3 Then
                            sY = Val(strFinYear) + 1
                        Else
                            sY = Val(strFinYear)
                        End If
                    End If
                End If

                ' Rebuild output string

                ReturnDate = Format(CDate(sD & "/" & sM & "/" & sY), "dd/MM/yyyy")
            End If
        Catch ex As Exception
        End Try
    End Function

    Public Function ChkDate(ByVal Mstring As String, Optional ByVal blanktag As Boolean = False, Optional YearCodecheck As Boolean = True) As Boolean
        Dim Md, MM, MY As String
        ' Parts are read from fixed positions, so only text laid out exactly as dd/MM/yyyy can
        ' pass the checks below.
        Md = Mid(Mstring, 1, 2)
        MM = Mid(Mstring, 4, 2)
        MY = Mid(Mstring, 7, 4)
        ' A blank is accepted only when blanktag is set, either as an empty string or as the
        ' all-underscore mask.
        If (blanktag = True And Mstring = "__/__/____") Or (blanktag = True And Mstring = "") Then
            ChkDate = True
            Exit Function
        End If
        ' Each failed check shows its own message box and returns False at once, so only the first
        ' problem found is reported.
        If Len(Trim(Mstring)) < 10 Then
            MsgBox("Date Format Is Wrong.", vbInformation)
            ChkDate = False
            Exit Function
        End If
        If Val(Md) < 1 Or Val(Md) > 31 Then
            MsgBox("Day Is Wrong.", vbInformation)
            ChkDate = False
            Exit Function
        End If
        If Val(MM) < 1 Or Val(MM) > 12 Then
            MsgBox("Month Is Wrong.", vbInformation)
            ChkDate = False
            Exit Function
        End If
        ' Years are limited to 1900 to 3000 inclusive.
        If Val(MY) < 1900 Or Val(MY) > 3000 Then
            MsgBox("Year Is Wrong.", vbInformation)
            ChkDate = False
            Exit Function
        End If
        ' IsDate catches day and month pairs that pass the range checks but do not exist, such as
        ' 31/04.
        If IsDate(Mstring) = False Then
            MsgBox("Invalid Date.", vbInformation)
            ChkDate = False
            Exit Function
        End If
        ChkDate = True
    End Function
End Class
