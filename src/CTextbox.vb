''' <summary>
''' A user control that wraps an inner TextBox1, keeps it filling the control, colours it by focus
''' and can hold its text as a rounded number. Most of the inner box's focus, key and validation
''' events are handled here first and then raised again through this control's own events of the
''' same names. The TextType field decides the text rule: -1 keeps free text and strips apostrophes,
''' while any other value rounds the text to that many decimals. The Text setter, the TextType
''' setter and Validating all apply this rule. Enter records the trimmed text, and Leave compares
''' against it to set TextValueChanged.
''' </summary>
Public Class CTextbox

    ''' <summary>
    ''' The got-focus colour is painted in TextBox1_GotFocus. The lost-focus colour below is painted
    ''' at load and on every LostFocus.
    ''' </summary>
    Private m_GotFocusColor As System.Drawing.Color = System.Drawing.Color.LightCyan

    Private m_LostFocusColor As System.Drawing.Color = System.Drawing.Color.White

    ''' <summary>
    ''' Math.Round accepts only 0 to 15 digits, so the usable values are -1 or 0 through 15.
    ''' </summary>
    Private M_textType As Integer = -1

    ''' <summary>
    ''' This flag is set on every Leave and holds until the next Leave or until a caller writes
    ''' TextValueChanged.
    ''' </summary>
    Private M_TextValueChanged As Boolean = False

    ''' <summary>
    ''' This holds the trimmed text as it was on Enter. For example, entering with "12" and leaving
    ''' with " 12 " counts as unchanged.
    ''' </summary>
    Private GotFocusValue As String

    Public Event GotFocus(ByVal sender, ByVal e)

    Public Event LostFocus(ByVal sender, ByVal e)

    Public Event Validating(ByVal sender, ByVal e)

    Public Event Keydown(ByVal sender, ByVal e)

    Public Event KeyPress(ByVal sender, ByVal e)

    Private Sub CTextBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Resize repeats this sizing, so the inner box tracks later size changes too.
        TextBox1.Width = Me.Width
        TextBox1.Height = Me.Height

        TextBox1.BackColor = m_LostFocusColor

    End Sub


    Public Property Gotfocuscolor() As Color
        Get
            Return Me.m_GotFocusColor
        End Get
        Set(ByVal value As Color)
            Me.m_GotFocusColor = value
        End Set
    End Property
    Private Sub TextBox1_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Enter

        GotFocusValue = Trim(TextBox1.Text)


    End Sub

    Private Sub TextBox1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.GotFocus
        TextBox1.BackColor = m_GotFocusColor
        ' Selecting all the text means the first keystroke replaces the old value instead of
        ' appending to it.
        TextBox1.SelectAll()

        RaiseEvent GotFocus(sender, e)
       

    End Sub

    ''' <summary>
    ''' The focus handlers overwrite this colour on the next focus change, so a lasting colour must
    ''' be set through Gotfocuscolor or Lostfocuscolor.
    ''' </summary>
    Public Overrides Property BackColor() As System.Drawing.Color
        Get
            Return Me.TextBox1.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            Me.TextBox1.BackColor = value
        End Set
    End Property

    Public Property Multiline() As Boolean
        Get
            Return Me.TextBox1.Multiline
        End Get
        Set(ByVal value As Boolean)
            Me.TextBox1.Multiline = value
        End Set
    End Property

    Public Overloads Property Font() As System.Drawing.Font
        Get
            Return Me.TextBox1.Font
        End Get
        Set(ByVal value As System.Drawing.Font)
            Me.TextBox1.Font = value
        End Set
    End Property

    Public Property Lostfocuscolor() As Color
        Get
            Return Me.m_LostFocusColor
        End Get
        Set(ByVal value As Color)
            Me.m_LostFocusColor = value
        End Set
    End Property

    Public Property MaxLength() As Long
        Get

            Return Me.TextBox1.MaxLength
        End Get
        Set(ByVal value As Long)
            ' The Long value is narrowed to Integer here, so a value outside the Integer range
            ' throws an OverflowException.
            Me.TextBox1.MaxLength = value
        End Set
    End Property

    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        If Not TextBox1.Multiline Then
            ' Only single-line boxes move focus this way, so multi-line text keeps Enter and the
            ' arrows for editing.
            If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Down Then
                ' SendKeys posts a Tab, which moves focus to the next control in tab order. In
                ' "+{tab}" below, the "+" means Shift, so Up moves focus back.
                SendKeys.Send("{tab}")
            ElseIf e.KeyCode = Keys.Up Then
                SendKeys.Send("+{tab}")

            End If
        End If

        ' This event is raised for every key, including the ones that move focus.
        RaiseEvent Keydown(sender, e)
    End Sub

    Public Overrides Property Text() As String
        Get
            Return TextBox1.Text

        End Get
        Set(ByVal value As String)

            ' The new value is stored first so that the TextType rule below reformats it.
            TextBox1.Text = value
            If TextType <> -1 Then
                TextBox1.TextAlign = HorizontalAlignment.Right
                ' Val reads only a leading number with "." as decimal separator, so "abc" or empty
                ' text becomes "0", and the result is written back with "." in any culture.
                ' Math.Round rounds midpoints to even, so 2.5 with TextType 0 gives "2".
                TextBox1.Text = Math.Round(Val(TextBox1.Text), TextType).ToString(Globalization.CultureInfo.InvariantCulture)
            Else
                TextBox1.TextAlign = HorizontalAlignment.Left
                ' Every apostrophe is removed, not only leading or trailing ones.
                TextBox1.Text = Replace(TextBox1.Text, "'", "")

            End If
        End Set
    End Property

    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        RaiseEvent KeyPress(sender, e)

    End Sub

    Private Sub TextBox1_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Leave
        ' The comparison uses trimmed text, so added or removed outer spaces do not count as a
        ' change.
        If Trim(TextBox1.Text) = GotFocusValue Then
            M_TextValueChanged = False
        Else
            M_TextValueChanged = True
        End If


    End Sub

    Private Sub TextBox1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.LostFocus

        TextBox1.BackColor = m_LostFocusColor
        RaiseEvent LostFocus(sender, e)


    End Sub

    Private Sub CTextBox_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        ' The inner box is pinned at the origin so that it always covers the whole control.
        TextBox1.Location = New Point(0, 0)

        TextBox1.Width = Me.Width
        TextBox1.Height = Me.Height

    End Sub

    Private Sub TextBox1_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TextBox1.Validating
        If TextType <> -1 Then
            TextBox1.TextAlign = HorizontalAlignment.Right
            ' The text is normalised before Validating is raised, so subscribers see the rounded
            ' value. They receive the same CancelEventArgs, so setting Cancel keeps focus in the
            ' box.
            TextBox1.Text = Math.Round(Val(TextBox1.Text), TextType).ToString(Globalization.CultureInfo.InvariantCulture)
        Else
            TextBox1.TextAlign = HorizontalAlignment.Left
            TextBox1.Text = Replace(TextBox1.Text, "'", "")
        End If
        RaiseEvent Validating(sender, e)
    End Sub

    Public Property TextType() As Integer
        Get
            Return M_textType
        End Get
        Set(ByVal value As Integer)
            ' The existing text is reformatted at once. For example, "3.14159" with a value of 2
            ' becomes "3.14", and switching back to -1 keeps "3.14" but aligns it left.
            M_textType = value
            If TextType <> -1 Then
                TextBox1.TextAlign = HorizontalAlignment.Right
                TextBox1.Text = Math.Round(Val(TextBox1.Text), TextType).ToString(Globalization.CultureInfo.InvariantCulture)
            Else
                TextBox1.TextAlign = HorizontalAlignment.Left
                TextBox1.Text = Replace(TextBox1.Text, "'", "")

            End If
        End Set
    End Property

    Public Overloads Property Size() As Size

        Get
            Return MyBase.Size

        End Get
        Set(ByVal value As Size)

            MyBase.Size = value
            ' The inner box is sized alongside the control; Resize also does this.
            TextBox1.Size = value

        End Set
    End Property
    Public Property [ReadOnly]() As Boolean
        Get
            Return TextBox1.ReadOnly
        End Get
        Set(ByVal value As Boolean)
            TextBox1.ReadOnly = value
        End Set
    End Property
    Public Property Passworchar() As Char
        Get
            Return TextBox1.PasswordChar
        End Get
        Set(ByVal value As Char)
            TextBox1.PasswordChar = value
        End Set
    End Property

    Public Property TextValueChanged() As Boolean
        Get
            Return M_TextValueChanged
        End Get
        Set(ByVal value As Boolean)
            ' Callers can reset the flag to False after acting on a change; it is otherwise
            ' recomputed on the next Leave.
            M_TextValueChanged = value
        End Set
    End Property

End Class
