' Implements a lookup field: a read-only text box shows the display text of one row from the first
' table of the DataSet held in DataSource, and typing a letter, digit, Space or F2 in it opens a
' modal popup with a search box and a two-column list that filters as the user types. Enter in the
' popup picks a row, closes the popup and copies that row's display text back into the box. The
' chosen row lives in MreturnText and Mreturnvalue, which the key handlers, Validating and
' SelectedValue all read. Setting SelectedValue looks a row up by its value column instead.
' DataSource, ValueMember and DisplayMember must be set before either path runs.
Imports System.ComponentModel

Public Class DataList
    ''' <summary>
    ''' Set on the first run of datalist_Load, so the popup's columns and controls are added only
    ''' once, even when setthevalue forces the load before the Load event fires.
    ''' </summary>
    Dim MListLoaded As Boolean
    Dim MSecondTime As Boolean

    Dim IsOk As Boolean
    Dim m_TotalRows As Single

    Dim m_GotFocusColor As Color = Color.LightCyan
    Dim m_LostFocusColor As Color = System.Drawing.Color.White


    Dim Mvaluemember As String
    Dim Mdisplaymember As String

    Private WithEvents txtSearch As New TextBox
    Private WithEvents LV1 As New ListView

    Dim btnOK As Button

    ''' <summary>
    ''' Value requested through the SelectedValue setter; the getter returns Mreturnvalue instead,
    ''' which changes only when a row matches.
    ''' </summary>
    Dim Mvalue As String
    ''' <summary>
    ''' Popup window, built once in datalist_Load and reused for every search; it is never added to
    ''' this control's Controls, so DataList_Disposed disposes it.
    ''' </summary>
    Dim FRM As New Form

    ''' <summary>
    ''' Display and value text of the current selection; both are empty while nothing is chosen,
    ''' which blocks arrow and Enter navigation and makes Validating cancel.
    ''' </summary>
    Dim MreturnText As String
    Dim Mreturnvalue As String
    Dim Mformtop As Double
    Dim Mformleft As Double

    Public Event TextChanged(ByVal sender As Object, ByVal e As Object)
    Public Event Keydown(ByVal sender As Object, ByVal e As Object)
    Public Event Keypress(ByVal sender As Object, ByVal e As Object)

    Public Event LostFocus(ByVal sender As Object, ByVal e As Object)
    Public Event GotFocus(ByVal sender As Object, ByVal e As Object)
    Public Event Validating(ByVal sender As Object, ByVal e As Object)


    Private Sub DataList_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' FRM is not parented to this control, so it has to be released here.
        FRM.Dispose()
        FRM = Nothing
    End Sub
    Private Sub datalist_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If MListLoaded Then Exit Sub
        MListLoaded = True
        ' The control collapses to the text box's height; the list only appears in the popup
        ' window.
        Me.Height = TextBox1.Height
        TextBox1.Visible = True
        TextBox1.ReadOnly = True
        TextBox1.BackColor = Color.White

        FRM.StartPosition = FormStartPosition.CenterScreen
        FRM.WindowState = FormWindowState.Normal
        FRM.Size = New Size(300, 445)
        txtSearch.Top = 10
        txtSearch.Left = 10
        txtSearch.Size = New Drawing.Size(290, 30)
        txtSearch.TabIndex = 0
        LV1.Top = 40
        LV1.Left = 10
        LV1.TabIndex = 1
        LV1.Font = TextBox1.Font
        LV1.Size = New Size(280, 390)
        LV1.FullRowSelect = True
        ' Zero width keeps the value column hidden while its text still travels with each row.
        LV1.Columns.Add("Code", 0, HorizontalAlignment.Left)
        LV1.Columns.Add("Description", 290, HorizontalAlignment.Left)
        LV1.View = View.Details
        FRM.Controls.Add(LV1)
        FRM.Controls.Add(txtSearch)

    End Sub

    Public Overrides Property BackColor() As System.Drawing.Color
        Get
            Return TextBox1.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            TextBox1.BackColor = value
        End Set
    End Property

    Public Overloads Property Font() As Drawing.Font
        Get
            Return TextBox1.Font
        End Get
        Set(ByVal value As Drawing.Font)
            TextBox1.Font = value
        End Set
    End Property
   
    Public Property Gotfocuscolor() As Color
        Get
            Return m_GotFocusColor
        End Get
        Set(ByVal value As Color)
            m_GotFocusColor = value
        End Set
    End Property
    Public Property Lostfocuscolor() As Color
        Get
            Return m_LostFocusColor
        End Get
        Set(ByVal value As Color)
            m_LostFocusColor = value
        End Set
    End Property

    Public Overloads Property DataSource() As Object
        Get
            ' The object stored here is cast to a DataSet by setthevalue and FillData.
            Return ds.DataSource
        End Get
        Set(ByVal value As Object)
            ds.DataSource = value
        End Set
    End Property
  
    Public Property ValueMember() As String
        Get
            Return Mvaluemember
        End Get
        Set(ByVal value As String)
            Mvaluemember = value
        End Set
    End Property
   
    Public Property DisplayMember() As String
        Get
            Return Mdisplaymember
        End Get
        Set(ByVal value As String)
            Mdisplaymember = value
        End Set
    End Property

    Private Sub datalist_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        TextBox1.Left = 0
        TextBox1.Top = 0

        ' Keeps the text box pinned to the top-left and as wide as the control after each resize.
        TextBox1.Width = Me.Width
    End Sub

    Public Property Text()
        Get
            Return TextBox1.Text
        End Get
        Set(value)
            TextBox1.Text = value
        End Set
    End Property
   
    Public Overloads Property Size() As Size
        Get
            Return MyBase.Size
        End Get
        Set(ByVal Value As Size)
            MyBase.Size = Value
            ' Sizing the control also sizes the inner text box, so both stay the same size.
            TextBox1.Size = Value
        End Set
    End Property

    Private Sub datalist_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
        RaiseEvent LostFocus(sender, e)

    End Sub

    Public Property SelectedValue() As String
        Get
            Return Mreturnvalue
        End Get
        Set(value As String)
            Mvalue = value
            setthevalue()
        End Set
    End Property
    ''' <summary>
    ''' Finds the first row whose value column equals Mvalue, ignoring case, and makes it the
    ''' selection: one list row, the box text and both return fields. For example, with Mvalue "ab1"
    ''' a row whose value is "AB1" matches. If no row matches, the list ends up empty and the
    ''' previous selection stays.
    ''' </summary>
    Private Sub setthevalue()

        Dim iCount As Integer
        Dim i As Integer
        Dim LI As Windows.Forms.ListViewItem
        Dim MyDataSet As DataSet = ds.DataSource

        If MListLoaded = False Then
            ' The list columns must exist before rows are added to it.
            datalist_Load(Nothing, Nothing)
        End If

        iCount = 0

        LV1.Items.Clear()

        If MyDataSet Is Nothing Then
            Exit Sub
        End If

        If MyDataSet.Tables.Count = 0 Then
            Exit Sub
        End If

        For i = 0 To MyDataSet.Tables(0).Rows.Count - 1
            If LCase(MyDataSet.Tables(0).Rows(i)(Mvaluemember).ToString()) = LCase(Mvalue) Then
                ListViewAddNewItem(LV1, iCount)
                LI = LV1.Items(iCount)
                LI.SubItems(0).Text = MyDataSet.Tables(0).Rows(i)(Mvaluemember).ToString()
                LI.SubItems(1).Text = MyDataSet.Tables(0).Rows(i)(Mdisplaymember).ToString()
                TextBox1.Text = MyDataSet.Tables(0).Rows(i)(Mdisplaymember).ToString()
                MreturnText = MyDataSet.Tables(0).Rows(i)(Mdisplaymember).ToString()
                Mreturnvalue = MyDataSet.Tables(0).Rows(i)(Mvaluemember).ToString()

                iCount = iCount + 1
                ' Only the first matching row is used.
                Exit Sub
            End If
        Next

    End Sub


    Private Sub TextBox1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.GotFocus
        TextBox1.BackColor = m_GotFocusColor
        RaiseEvent GotFocus(Me, e)
    End Sub

    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        ' Subscribers see every key, including the ones swallowed below.
        RaiseEvent Keydown(sender, e)

        ' Down and Enter move focus forward and Up moves it back, but only once a value is chosen;
        ' the keys are marked handled either way.
        If e.KeyCode = Keys.Down Then
            If Mreturnvalue <> "" Then
                SendKeys.Send("{TAB}")
            End If
            e.Handled = True
            Exit Sub
        End If
        If e.KeyCode = Keys.Up Then
            If Mreturnvalue <> "" Then
                SendKeys.Send("+{TAB}")
            End If
            e.Handled = True
            Exit Sub
        End If
        If e.KeyCode = Keys.Enter Then
            If Mreturnvalue <> "" Then
                SendKeys.Send("{TAB}")
            End If
            e.Handled = True
            Exit Sub
        End If
    End Sub

    Private Sub TextBox1_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TextBox1.Validating
        ' An empty selection keeps focus in the control; the event is still raised afterward, so
        ' handlers can read or change e.Cancel.
        If Mreturnvalue = "" And MreturnText = "" Then

            MsgBox("empty")
            e.Cancel = True
        End If
        RaiseEvent Validating(sender, e)

    End Sub
    ''' <summary>
    ''' Lists every row whose display column, lowercased and passed through ReplaceGS, contains the
    ''' search text treated the same way. Empty search text, or text made only of stripped
    ''' characters, lists all rows.
    ''' </summary>
    Private Sub FillData(ByVal Mstring As String, Optional ByVal Mstart As Boolean = False)
        Dim iCount As Integer
        Dim i As Integer
        Dim LI As Windows.Forms.ListViewItem
        Dim MyDataSet As DataSet = ds.DataSource

        iCount = 0
        LV1.Items.Clear()


        For i = 0 To MyDataSet.Tables(0).Rows.Count - 1
            If InStr(ReplaceGS(LCase(MyDataSet.Tables(0).Rows(i)(Mdisplaymember).ToString())), ReplaceGS(LCase(Mstring))) > 0 Or ReplaceGS(LCase(Mstring)) = "" Then

                ListViewAddNewItem(LV1, iCount)
                LI = LV1.Items(iCount)
                LI.SubItems(0).Text = MyDataSet.Tables(0).Rows(i)(Mvaluemember).ToString()
                LI.SubItems(1).Text = MyDataSet.Tables(0).Rows(i)(Mdisplaymember).ToString()
                iCount = iCount + 1


            End If

        Next

        ' No match drops the last typed character and searches again, so the list shows rows for
        ' the longest prefix that matches. For example, "acx" with a row "Acme" falls back to
        ' "ac". An empty search lists all rows, so this stops once the text is empty.
        If iCount = 0 And Len(Mstring) > 0 Then

            Mstring = Microsoft.VisualBasic.Left(Mstring, Len(Mstring) - 1)

            ' Writing the search box also raises its TextChanged, which calls FillData again with
            ' the same text.
            txtSearch.Text = Mstring
            txtSearch.Select(txtSearch.Text.Length, 0)
            FillData(Mstring)
        End If

    End Sub

    Private Sub TextBox1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyUp
        Dim MKeyCode As Integer
        MKeyCode = e.KeyValue

        ' KeyData includes modifier bits, so a key held with Shift or Ctrl is above F2 and
        ' ignored; of the rest, Space (32) through F2 (113) covers the digit, letter and numpad
        ' ranges tested next.
        If e.KeyData > Keys.F2 Or e.KeyData < Keys.Space Then
            Exit Sub
        End If


        If (MKeyCode >= Keys.NumPad0 And MKeyCode <= Keys.NumPad9) Or (MKeyCode >= Keys.D0 And MKeyCode <= Keys.D9) Or (MKeyCode >= Keys.A And MKeyCode <= Keys.Z) Or e.KeyCode = Keys.Space Or e.KeyCode = Keys.F2 Then

            ' Typing starts a new search, so the old selection is dropped.
            MreturnText = ""
            Mreturnvalue = ""

            If e.KeyCode = Keys.Space Or e.KeyCode = Keys.F2 Then
                txtSearch.Text = ""
                ' Setting Text to an empty string raises no TextChanged if it is already empty, so
                ' the list is refilled with all rows directly.
                txtSearch_TextChanged(Nothing, Nothing)
            Else
                If (MKeyCode >= Keys.NumPad0 And MKeyCode <= Keys.NumPad9) Then
                    ' Numpad codes start at 96 and the character '0' is 48, so numpad 5 (101)
                    ' becomes '5' (53); letter keys map to uppercase letters, which the lowercase
                    ' search comparison treats the same.
                    txtSearch.Text = Convert.ToChar((MKeyCode - 48))
                Else
                    txtSearch.Text = Convert.ToChar(MKeyCode)
                End If
            End If
            txtSearch.Select(txtSearch.Text.Length, 0)
            ' ShowDialog blocks here until Enter closes the popup; the Tab that follows then moves
            ' focus past this control.
            ShowForm()
            SendKeys.Send("{TAB}")
        End If

    End Sub


    Private Sub ShowForm()

        If MSecondTime Then LV1.Items.Clear()
        FRM.ControlBox = False
        FRM.Top = Me.Top + Me.Height + 70
        FRM.Left = Me.Left + 70

        FRM.Text = "Select"

        ' Blocks until an Enter handler sets the window's DialogResult.
        FRM.ShowDialog()
        TextBox1.Text = MreturnText
     
    End Sub

    Private Sub txtSearch_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSearch.KeyDown
        If e.KeyCode = Keys.Down Then
            LV1.Focus()
        End If
    End Sub

    Private Sub txtSearch_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSearch.KeyPress
        Dim cancel As Boolean = False
        ' Enter picks the focused row when the list has focus, otherwise the first row. With an
        ' empty list the return fields stay as they were, empty after a KeyUp, and the popup still
        ' closes.
        If (Asc(e.KeyChar) = Keys.Enter) Then
            If LV1.Items.Count > 0 Then
                If LV1.Focused Then
                    MreturnText = LV1.FocusedItem.SubItems(1).Text
                    Mreturnvalue = LV1.FocusedItem.SubItems(0).Text
                Else
                    MreturnText = LV1.Items(0).SubItems(1).Text
                    Mreturnvalue = LV1.Items(0).SubItems(0).Text
                End If
            End If
            ' Setting DialogResult on the modal popup closes it and lets ShowDialog return to
            ' ShowForm.
            FRM.DialogResult = DialogResult.OK
            e.Handled = True
        Else

        End If
    End Sub

    Private Sub LV1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles LV1.KeyDown
        ' Together with txtSearch_KeyDown, the arrow keys move focus between the search box and
        ' the list.
        If e.KeyCode = Keys.Up Then
            ' Up on the first row, or with no row focused, goes back to the search box. Down in the
            ' search box goes into the list.
            If LV1.FocusedItem Is Nothing OrElse LV1.FocusedItem.Index = 0 Then
                txtSearch.Focus()
            End If
        End If
    End Sub
    Private Sub LV1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles LV1.KeyPress
        If (Asc(e.KeyChar) = Keys.Enter) Then
            If (Asc(e.KeyChar) = Keys.Enter) Then
                If LV1.Items.Count > 0 Then
                    ' The FocusedItem check guards against a list that has focus but no focused
                    ' row.
                    If LV1.Focused And LV1.FocusedItem IsNot Nothing Then
                        MreturnText = LV1.FocusedItem.SubItems(1).Text
                        Mreturnvalue = LV1.FocusedItem.SubItems(0).Text
                    Else
                        MreturnText = LV1.Items(0).SubItems(1).Text
                        Mreturnvalue = LV1.Items(0).SubItems(0).Text
                    End If
                End If
                FRM.DialogResult = DialogResult.OK
                e.Handled = True
            Else
                FRM.DialogResult = DialogResult.OK
                e.Handled = True
            End If

        Else
            ' Any other character typed in the list is appended to the search text, which
            ' refilters through txtSearch_TextChanged, and focus returns to the search box with
            ' the caret at the end.
            txtSearch.Text = txtSearch.Text & e.KeyChar
            txtSearch.Focus()
            txtSearch.Select(txtSearch.Text.Length, 0)


        End If
    End Sub
    Private Sub txtSearch_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSearch.TextChanged
        FillData(txtSearch.Text)
    End Sub
  
    Private Sub DataList_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        Mformtop = Me.Top
        Mformleft = Me.Left

    End Sub
    Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        RaiseEvent TextChanged(sender, e)
    End Sub
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        RaiseEvent Keypress(sender, e)
    End Sub
    Private Sub TextBox1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.LostFocus
        TextBox1.BackColor = m_LostFocusColor
    End Sub
    ''' <summary>
    ''' Strips spaces and a fixed set of punctuation so that searches ignore them. For example, "st.
    ''' john's" becomes "stjohns", which the search "st john" (reduced to "stjohn") matches.
    ''' </summary>
    Private Function ReplaceGS(ByVal Mstring As String) As String
        Mstring = Replace(Mstring, " ", "")
        Mstring = Replace(Mstring, ".", "")
        Mstring = Replace(Mstring, "/", "")
        Mstring = Replace(Mstring, "\", "")
        Mstring = Replace(Mstring, "(", "")
        Mstring = Replace(Mstring, ")", "")
        Mstring = Replace(Mstring, "*", "")
        Mstring = Replace(Mstring, "#", "")
        Mstring = Replace(Mstring, "@", "")
        Mstring = Replace(Mstring, "'", "")
        Mstring = Replace(Mstring, "-", "")
        Mstring = Replace(Mstring, "=", "")
        Mstring = Replace(Mstring, "&", "")
        ReplaceGS = Mstring
    End Function
End Class
