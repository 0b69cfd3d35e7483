''' <summary>
''' A user control that keeps a text box and a combo box on top of each other at the same origin and
''' shows only one of them at a time. The text box shows the current text while the control is idle.
''' Typing, Enter with unmatched text, or Up/Down on an empty text box calls DcFocus, which swaps in
''' the combo box and drops its list. When the combo box loses focus, its text is copied back and
''' the text box returns. Both controls share the two focus colors, m_TotalRows decides whether the
''' list may open at all, and several events are re-raised with the caller's arguments.
''' </summary>
Public Class Datacombo
    ''' <summary>
    ''' Set to 10 on Load and not changed anywhere else here; every check only tests whether it is
    ''' above zero, which decides whether keys open the list or are swallowed.
    ''' </summary>
    Private m_TotalRows As Single
    Private m_GotFocusColor As Color = Color.LightCyan
    Private m_LostFocusColor As Color = Color.White

    Public Event TextChanged(ByVal sender As Object, ByVal e As Object)
    Public Event Keydown(ByVal sender As Object, ByVal e As Object)
    Public Event Keypress(ByVal sender As Object, ByVal e As Object)
    Public Event LostFocus(ByVal sender As Object, ByVal e As Object)
    Public Event GotFocus(ByVal sender As Object, ByVal e As Object)
    Public Event Validating(ByVal sender As Object, ByVal e As Object)

    ''' <summary>
    ''' Starts in display mode, with the text box shown and the combo box hidden; heights follow the
    ''' combo box because its height comes from its font.
    ''' </summary>
    Private Sub datacombo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ComboBox1.Font = TextBox1.Font
        Me.Height = ComboBox1.Height
        TextBox1.Height = ComboBox1.Height
        TextBox1.Visible = True
        ComboBox1.Visible = False
        m_TotalRows = 10
        ComboBox1.BackColor = m_LostFocusColor
    End Sub



#Region "properties"
    ''' <summary>
    ''' Reads and writes only the combo box; the text box color is set by the focus handlers
    ''' instead.
    ''' </summary>
    Public Overrides Property BackColor As System.Drawing.Color
        Get
            Return ComboBox1.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            ComboBox1.BackColor = value
        End Set
    End Property

    ''' <summary>
    ''' After the font changes, the text box and the control take the combo box's new height, so the
    ''' overlaid controls stay the same size.
    ''' </summary>
    Public Overloads Property Font As Font
        Get
            Return TextBox1.Font
        End Get
        Set(ByVal value As Font)
            TextBox1.Font = value
            ComboBox1.Font = value
            TextBox1.Height = ComboBox1.Height
            Me.Height = ComboBox1.Height
        End Set
    End Property

    Public Property Gotfocuscolor As Color
        Get
            Return m_GotFocusColor
        End Get
        Set(ByVal value As Color)
            m_GotFocusColor = value
        End Set
    End Property

    Public Property Lostfocuscolor As Color
        Get
            Return m_LostFocusColor
        End Get
        Set(ByVal value As Color)
            m_LostFocusColor = value
        End Set
    End Property

    Private Sub ComboBox1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox1.GotFocus
        ComboBox1.BackColor = m_GotFocusColor
    End Sub

    Private Sub ComboBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ComboBox1.KeyDown
        ' KeyDown runs before KeyPress. Enter therefore first chooses the row that the text starts,
        ' or, unmatched, moves to a list item, and KeyPress then tabs out.
        If e.KeyCode = Keys.Enter Then
            ' FindString matches a prefix, so the text "ap" selects the first item beginning with
            ' "ap"; -1 means no item begins with the text.
            Dim found As Integer = ComboBox1.FindString(ComboBox1.Text)
            If found = -1 Then
                SendKeys.SendWait("{down}")
            Else
                ComboBox1.SelectedIndex = found
            End If
        End If
        RaiseEvent Keydown(sender, e)
    End Sub

    Private Sub ComboBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ComboBox1.KeyPress
        ' Asc of the Enter character is 13, the same number as Keys.Enter, so this compares the
        ' typed character with the key code.
        If Asc(e.KeyChar) = Keys.Enter Then
            SendKeys.Send("{TAB}")
            ' Handled, or Mono's combo drops the chosen row (SelectedIndex -1) and keeps its text.
            e.Handled = True
        End If
        RaiseEvent Keypress(sender, e)
    End Sub

    ''' <summary>
    ''' Mirrors every keystroke into the hidden text box, so its text is already current when it is
    ''' shown again.
    ''' </summary>
    Private Sub ComboBox1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ComboBox1.KeyUp
        TextBox1.Text = ComboBox1.Text
    End Sub
    ''' <summary>
    ''' Returns to display mode: the text is copied back, the text box is shown and the combo box is
    ''' hidden.
    ''' </summary>
    Private Sub combobox1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox1.LostFocus
        With TextBox1
            .Text = ComboBox1.Text
            .Visible = True
        End With
        ComboBox1.Visible = False
        ComboBox1.BackColor = m_LostFocusColor
    End Sub

    Private Sub combobox1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox1.TextChanged
        TextBox1.Text = ComboBox1.Text
        RaiseEvent TextChanged(sender, e)
    End Sub

    Public Property DisplayMember As String
        Get
            Return ComboBox1.DisplayMember
        End Get
        Set(ByVal value As String)
            ComboBox1.DisplayMember = value
        End Set
    End Property

    Public Property ValueMember As String
        Get
            Return ComboBox1.ValueMember
        End Get
        Set(ByVal value As String)
            ComboBox1.ValueMember = value
        End Set
    End Property

    Public Property SelectedValue As Object
        Get
            Return ComboBox1.SelectedValue
        End Get
        Set(ByVal value As Object)
            ComboBox1.SelectedValue = value
        End Set
    End Property

    Public Property DataSource As Object
        Get
            Return ComboBox1.DataSource
        End Get
        Set(ByVal value As Object)
            ComboBox1.DataSource = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Both children are pinned at the origin, one over the other. The control's height is forced
    ''' to the combo box height whatever height was requested.
    ''' </summary>
    Private Sub datacombo_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Height = ComboBox1.Height
        TextBox1.Left = 0
        TextBox1.Top = 0
        ComboBox1.Left = 0
        ComboBox1.Top = 0
        TextBox1.Height = Me.Height
        TextBox1.Width = Me.Width
        ComboBox1.Width = Me.Width
    End Sub

    ''' <summary>
    ''' Home followed by Shift+End selects the whole text just assigned, so the first typed key
    ''' replaces it.
    ''' </summary>
    Private Sub TextBox1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.GotFocus
        TextBox1.BackColor = m_GotFocusColor
        TextBox1.Text = ComboBox1.Text
        SendKeys.Send("{Home}")
        SendKeys.Send("+{End}")
        RaiseEvent GotFocus(sender, e)
    End Sub

    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        ' With empty text and rows allowed, Up or Down opens the list. Otherwise Down acts like
        ' Tab and Up like Shift+Tab, moving to the next or previous control.
        If e.KeyCode = Keys.Down Then
            If Trim(TextBox1.Text) = "" And m_TotalRows > 0 Then
                DcFocus()
                ComboBox1.DroppedDown = True
            Else
                SendKeys.Send("{TAB}")
            End If
        Else
            If e.KeyCode = Keys.Up Then
                If Trim(TextBox1.Text) = "" And m_TotalRows > 0 Then
                    DcFocus()
                    ComboBox1.DroppedDown = True
                Else
                    SendKeys.Send("+{TAB}")
                End If
            Else
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies font, colors and width from the text box so the swap looks seamless. Focus moves to
    ''' the combo box before the text box is hidden.
    ''' </summary>
    Private Sub DcFocus()
        With ComboBox1
            .Font = TextBox1.Font
            .BackColor = TextBox1.BackColor
            .ForeColor = TextBox1.ForeColor
            .Width = TextBox1.Width
            .Visible = True
            .Focus()
            TextBox1.Visible = False
        End With
    End Sub
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        ' When rows are allowed, Enter tabs on only if the combo text prefix-matches an item, and
        ' otherwise opens the list. Any other key also opens the list.
        If m_TotalRows > 0 Then
            If Asc(e.KeyChar) = Keys.Enter Then
                If ComboBox1.FindString(ComboBox1.Text) = -1 Then
                    DcFocus()
                    ComboBox1.DroppedDown = True
                Else
                    SendKeys.Send("{TAB}")
                End If
            Else
                ' The list is dropped before the text is seeded, so the drop-down cannot reset the
                ' seeded text.
                DcFocus()
                ComboBox1.DroppedDown = True
                ' Only codes 33 to 126 seed the text, which leaves out space and control
                ' characters. For example, typing "b" leaves the text as "b" with the caret at
                ' position 1, while a space opens the list without seeding.
                If Asc(e.KeyChar) > 32 And Asc(e.KeyChar) < 127 Then
                    ComboBox1.Text = e.KeyChar.ToString
                    ComboBox1.SelectionStart = Len(ComboBox1.Text)
                End If
            End If
        Else
            ' With no rows, Enter tabs on and every other character is dropped by setting KeyChar
            ' to Nothing, so the text box takes no typing.
            If Asc(e.KeyChar) = Keys.Enter Then
                SendKeys.Send("{TAB}")
            Else
                e.KeyChar = Nothing
            End If

        End If
    End Sub

    ''' <summary>
    ''' Keeps the text box in step with the combo box when focus moves away, including when DcFocus
    ''' hands focus to the combo box.
    ''' </summary>
    Private Sub TextBox1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.LostFocus
        TextBox1.Text = ComboBox1.Text
        TextBox1.BackColor = m_LostFocusColor
    End Sub

    ''' <summary>
    ''' With rows allowed, empty or unmatched text makes the combo box step to a list item before
    ''' validation continues. With no rows, the text is cleared. In both cases the text box gets the
    ''' final text before Validating is re-raised.
    ''' </summary>
    Private Sub ComboBox1_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ComboBox1.Validating
        If m_TotalRows > 0 Then
            If ComboBox1.FindString(ComboBox1.Text) = -1 Or ComboBox1.Text = "" Then
                SendKeys.SendWait("{DOWN}")
            End If
        Else
            ComboBox1.Text = ""
        End If
        TextBox1.Text = ComboBox1.Text
        RaiseEvent Validating(sender, e)
    End Sub

    ''' <summary>
    ''' Typed Object and written to both controls. The combo box's TextChanged handler also copies
    ''' the text into the text box and raises TextChanged.
    ''' </summary>
    Public Property Text As Object
        Get
            Return ComboBox1.Text
        End Get
        Set(ByVal value As Object)
            ComboBox1.Text = value
            TextBox1.Text = value
        End Set
    End Property

    Public Property SelectedIndex As Integer
        Get
            Return ComboBox1.SelectedIndex
        End Get
        Set(ByVal value As Integer)
            ComboBox1.SelectedIndex = value
        End Set
    End Property

    Public Property SelectedText As String
        Get
            Return ComboBox1.SelectedText
        End Get
        Set(ByVal value As String)
            ComboBox1.SelectedText = value
        End Set
    End Property

    Public Property Selecteditem As Object
        Get
            Return ComboBox1.SelectedItem
        End Get
        Set(ByVal value As Object)
            ComboBox1.SelectedItem = value
        End Set
    End Property

    ''' <summary>
    ''' Gives the control and both children the same size; setting MyBase.Size also runs the Resize
    ''' handler.
    ''' </summary>
    Public Overloads Property Size As Size
        Get
            Return MyBase.Size
        End Get
        Set(ByVal value As Size)
            MyBase.Size = value
            TextBox1.Size = value
            ComboBox1.Size = value
        End Set
    End Property

    ''' <summary>
    ''' Raised on Leave, so it fires only when focus leaves the whole control, not when focus swaps
    ''' between the text box and the combo box inside it.
    ''' </summary>
    Private Sub Datacombo_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
        RaiseEvent LostFocus(sender, e)
    End Sub
End Class
