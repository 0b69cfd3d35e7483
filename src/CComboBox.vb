''' <summary>
''' A user control that shows a plain text box while idle and swaps in a drop-down-list combo box,
''' laid over it at the same place and width, once the user types into the box. The combo's
''' selection is mirrored into the text box on key-up, text change and loss of focus, and losing
''' focus on the combo swaps the text box back. Enter, Up and Down move focus with sent Tab
''' keystrokes instead of editing. Two colour fields paint whichever control has focus. The combo's
''' focus, key-down, text-change and validating events are re-raised as shadowed events whose
''' arguments are typed Object.
''' </summary>
Public Class CComboBox
    Private Sub CComboBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The font is copied first because the combo's height follows its font, and that height
        ' then sets the height of both the control and the text box.
        ComboBox1.Font = TextBox1.Font
        Me.Height = ComboBox1.Height
        TextBox1.Height = ComboBox1.Height
        TextBox1.Width = Me.Width
        ComboBox1.Width = Me.Width
        TextBox1.Visible = True
        ComboBox1.Visible = False
        ' DropDownList lets the combo take only values from Items, so the text box can only ever
        ' show an item's text.
        ComboBox1.DropDownStyle = ComboBoxStyle.DropDownList
        ComboBox1.BackColor = m_LostFocusColor
    End Sub
    ''' <summary>
    ''' Only the combo's colour is read or written here; cmbFocus overwrites it with the text box
    ''' colour whenever the combo is shown.
    ''' </summary>
    Public Overrides Property BackColor() As System.Drawing.Color
        Get
            Return ComboBox1.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            ComboBox1.BackColor = value
        End Set
    End Property
    ''' <summary>
    ''' After a font change the heights are taken again from the combo, so a larger font makes the
    ''' whole control taller.
    ''' </summary>
    Public Overloads Property Font() As System.Drawing.Font
        Get
            Return TextBox1.Font
        End Get
        Set(ByVal value As System.Drawing.Font)
            TextBox1.Font = value
            ComboBox1.Font = value
            TextBox1.Height = ComboBox1.Height
            Me.Height = ComboBox1.Height
        End Set
    End Property
    ''' <summary>
    ''' The text box takes this colour on gaining focus, and cmbFocus carries it over to the combo.
    ''' </summary>
    Private m_GotFocusColor As Color = Color.LightCyan
    Public Property Gotfocuscolor() As Color
        Get
            Return m_GotFocusColor
        End Get
        Set(ByVal Value As Color)
            m_GotFocusColor = Value
        End Set
    End Property
    ''' <summary>
    ''' The text box takes this colour on losing focus, and the combo takes it when it is hidden.
    ''' </summary>
    Private m_LostFocusColor As Color = Color.White
    Public Property Lostfocuscolor() As Color
        Get
            Return m_LostFocusColor
        End Get
        Set(ByVal Value As Color)
            m_LostFocusColor = Value
        End Set
    End Property
    Private Sub ComboBox1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox1.GotFocus
        RaiseEvent GotFocus(sender, e)
    End Sub
    Private Sub ComboBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ComboBox1.KeyDown
        ' On Enter with items present but none selected, the first item is chosen before Tab moves
        ' focus on, which in turn hides the combo through combobox1_LostFocus. Keydown is raised
        ' afterwards for every key, not just Enter.
        If e.KeyCode = Keys.Enter Then
            If ComboBox1.Items.Count > 0 Then
                If ComboBox1.SelectedIndex < 0 Then
                    ComboBox1.SelectedIndex = 0
                End If
            End If
            System.Windows.Forms.SendKeys.Send("{TAB}")
        End If
        RaiseEvent Keydown(sender, e)
    End Sub
    Private Sub ComboBox1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ComboBox1.KeyUp
        TextBox1.Text = ComboBox1.Text
    End Sub
    ''' <summary>
    ''' This is the swap back: the text box is shown with the combo's last text before the combo is
    ''' hidden.
    ''' </summary>
    Private Sub combobox1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox1.LostFocus
        With TextBox1
            .Text = ComboBox1.Text
            .Visible = True
        End With
        ComboBox1.Visible = False
        ComboBox1.BackColor = m_LostFocusColor
        RaiseEvent LostFocus(sender, e)
    End Sub
    Private Sub combobox1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox1.TextChanged
        TextBox1.Text = ComboBox1.Text
        RaiseEvent TextChanged(sender, e)
    End Sub
    Public Property DisplayMember() As String
        Get
            Return ComboBox1.DisplayMember
        End Get
        Set(ByVal val As String)
            ComboBox1.DisplayMember = val
        End Set
    End Property
    ''' <summary>
    ''' The height is always forced back to the combo's height, so resizing the control to 200 by 50
    ''' leaves it 200 wide but only one combo row tall.
    ''' </summary>
    Private Sub CComboBox_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Height = ComboBox1.Height
        TextBox1.Left = 0
        TextBox1.Top = 0
        ComboBox1.Left = 0
        ComboBox1.Top = 0
        TextBox1.Height = Me.Height
        TextBox1.Width = Me.Width
        ComboBox1.Width = Me.Width
    End Sub
    Private Sub TextBox1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.GotFocus
        TextBox1.BackColor = m_GotFocusColor
        ' With no items the box is emptied. The Home and Shift+End keystrokes then select its
        ' whole text.
        If ComboBox1.Items.Count < 1 Then
            TextBox1.Text = ""
        Else
            TextBox1.Text = ComboBox1.Text
        End If
        System.Windows.Forms.SendKeys.Send("{Home}")
        System.Windows.Forms.SendKeys.Send("+{End}")
    End Sub
    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        ' Up and Down act as Shift+Tab and Tab, moving focus between controls.
        If e.KeyCode = Keys.Down Then
            System.Windows.Forms.SendKeys.Send("{TAB}")
        ElseIf e.KeyCode = Keys.Up Then
            System.Windows.Forms.SendKeys.Send("+{TAB}")
        Else
        End If
    End Sub
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        ' With an empty list, Enter still moves focus on, and any other character is replaced by
        ' ChrW(0) so nothing is typed.
        If ComboBox1.Items.Count < 1 Then
            If Asc(e.KeyChar) = Keys.Enter Then
                System.Windows.Forms.SendKeys.Send("{TAB}")
            Else
                e.KeyChar = ChrW(0)
            End If
            Exit Sub
        End If
        ' Keys.Enter is 13, the code of the carriage return that Enter produces as KeyChar. Enter
        ' opens the combo only when nothing is selected; otherwise it moves on.
        If Asc(e.KeyChar) = Keys.Enter Then
            If ComboBox1.SelectedIndex < 0 Then
                cmbFocus()
            Else
                System.Windows.Forms.SendKeys.Send("{TAB}")
            End If
        Else
            cmbFocus()
            ' The list opens on the newly focused combo before the typed character picks its item.
            ComboBox1.DroppedDown = True
            ' Only printable characters from 33 to 126 are passed on, so space and control keys
            ' just open the list. The character picks the next item it starts, as typing it in the
            ' list does; SendKeys would read + ^ % ~ ( ) { } as codes of its own.
            If Asc(e.KeyChar) > 32 And Asc(e.KeyChar) < 127 Then
                ' FindString matches without regard to case and searches after the given index.
                ' For example, with Apple, Avocado and Banana and Apple selected, typing "a"
                ' returns 1, which is Avocado.
                Dim found As Integer = ComboBox1.FindString(e.KeyChar, ComboBox1.SelectedIndex)
                If found >= 0 Then ComboBox1.SelectedIndex = found
            End If
        End If
    End Sub
    Private Sub TextBox1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.LostFocus
        ' If items exist, the first one is selected whenever nothing is, so the text box never
        ' shows blank text while there is something to show.
        If ComboBox1.SelectedIndex < 0 Then
            If ComboBox1.Items.Count > 0 Then
                ComboBox1.SelectedIndex = 0
            End If
        End If
        TextBox1.Text = ComboBox1.Text
        TextBox1.BackColor = m_LostFocusColor
    End Sub
    Public Delegate Sub ValidatingEventHandler(ByVal sender As Object, ByVal e As Object)
    Public Shadows Event Validating As ValidatingEventHandler
    ''' <summary>
    ''' The CancelEventArgs object is passed on as Object, so a handler must cast it to set Cancel
    ''' on the same instance.
    ''' </summary>
    Private Sub ComboBox1_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ComboBox1.Validating
        RaiseEvent Validating(sender, e)
    End Sub
    Public Shadows Property Text()
        Get
            Return ComboBox1.Text
        End Get
        Set(ByVal Value)
            ' Both controls are written so that the value shows even while the combo is hidden.
            ComboBox1.Text = Value
            TextBox1.Text = Value
        End Set
    End Property
    Public Property SelectedIndex() As Integer
        Get
            Return ComboBox1.SelectedIndex
        End Get
        Set(ByVal Value As Integer)
            ComboBox1.SelectedIndex = Value
        End Set
    End Property
    Public Shadows Property SelectedText() As String
        Get
            Return ComboBox1.SelectedText
        End Get
        Set(ByVal val As String)
            ComboBox1.SelectedText = val
        End Set
    End Property

    Public Shadows Property Selecteditem()
        Get
            Return ComboBox1.SelectedItem
        End Get
        Set(ByVal val)
            ComboBox1.SelectedItem = val
        End Set
    End Property
    ''' <summary>
    ''' This is the combo's own collection. Adding items here is what lets TextBox1_KeyPress accept
    ''' typing.
    ''' </summary>
    Public ReadOnly Property Items() As System.Windows.Forms.ComboBox.ObjectCollection
        Get
            Return ComboBox1.Items
        End Get

    End Property

    ''' <summary>
    ''' The combo takes the text box's font, colours and width so the swap is seamless. It is made
    ''' visible before Focus is called because a hidden control cannot take focus, and the text box
    ''' is hidden only afterwards.
    ''' </summary>
    Private Sub cmbFocus()
        With ComboBox1
            .Font = TextBox1.Font
            .BackColor = TextBox1.BackColor
            .ForeColor = TextBox1.ForeColor
            .Width = TextBox1.Width
            .Visible = True
            .Focus()
        End With
        TextBox1.Visible = False
    End Sub

    ''' <summary>
    ''' These shadow the base events, and only the combo's handlers raise them, so the text box's
    ''' own focus changes are not reported.
    ''' </summary>
    Public Delegate Sub GotFocusEventHandler(ByVal sender As Object, ByVal e As Object)
    Public Shadows Event GotFocus As GotFocusEventHandler

    Public Delegate Sub LostFocusEventHandler(ByVal sender As Object, ByVal e As Object)
    Public Shadows Event LostFocus As LostFocusEventHandler

    Public Delegate Sub KeydownEventHandler(ByVal sender As Object, ByVal e As Object)
    Public Shadows Event Keydown As KeydownEventHandler

    Public Delegate Sub TextChangedEventHandler(ByVal sender As Object, ByVal e As Object)
    Public Shadows Event TextChanged As TextChangedEventHandler


End Class
