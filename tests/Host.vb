Imports System.Globalization
Imports System.Runtime.ExceptionServices
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Hosts controls on a form run as a caller's program runs it, in the en-GB culture, and drives
''' them with SendKeys from inside that form's message loop.
''' </summary>
Friend Module Host
    Private Declare Function XOpenDisplay Lib "libX11.so.6" (name As IntPtr) As IntPtr
    Private Declare Function XSetInputFocus Lib "libX11.so.6" (display As IntPtr, window As IntPtr, revertTo As Integer, time As IntPtr) As Integer
    Private Declare Function XCloseDisplay Lib "libX11.so.6" (display As IntPtr) As Integer

    ''' <summary>
    ''' Runs a form holding the fields top to bottom in tab order, and the steps once it is shown;
    ''' the form closes after the steps, and what they threw is thrown here.
    ''' </summary>
    Sub Run(steps As Func(Of Form, Task), ParamArray fields As Control())
        Thread.CurrentThread.CurrentCulture = New CultureInfo("en-GB")
        Dim failure As ExceptionDispatchInfo = Nothing
        Dim form As New Form With {.ShowInTaskbar = False}
        ' A handler's exception fails the test, where Mono would show its own dialog and wait.
        Dim thrown As ThreadExceptionEventHandler = Sub(sender, e) failure = ExceptionDispatchInfo.Capture(e.Exception)
        AddHandler Application.ThreadException, thrown
        For i As Integer = 0 To fields.Length - 1
            fields(i).Location = New Drawing.Point(10, 10 + i * 35)
            fields(i).TabIndex = i
            form.Controls.Add(fields(i))
        Next
        AddHandler form.Shown,
            Async Sub()
                Try
                    GiveKeyboard(form)
                    Await Task.Delay(100)
                    Await steps(form)
                Catch ex As Exception
                    failure = ExceptionDispatchInfo.Capture(ex)
                End Try
                form.Dispose()
            End Sub
        Application.Run(form)
        RemoveHandler Application.ThreadException, thrown
        If failure IsNot Nothing Then failure.Throw()
    End Sub

    ''' <summary>Types keys into the focused control as a user would, and lets the form handle them.</summary>
    Async Function Type(keys As String) As Task
        SendKeys.Send(keys)
        Await Task.Delay(300)
    End Function

    ''' <summary>A (Code, Name) table of the given code and name pairs.</summary>
    Function CodeNames(ParamArray pairs As String()) As DataTable
        Dim table As New DataTable("Rows")
        table.Columns.Add("Code")
        table.Columns.Add("Name")
        For i As Integer = 0 To pairs.Length - 1 Step 2
            table.Rows.Add(pairs(i), pairs(i + 1))
        Next
        Return table
    End Function

    ''' <summary>Gives a shown form the keyboard, as a window manager would; Xvfb has none.</summary>
    Sub GiveKeyboard(form As Form)
        Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
        XSetInputFocus(display, form.Handle, 1, IntPtr.Zero)
        XCloseDisplay(display)
    End Sub
End Module

''' <summary>
''' While in use, closes each message box that opens (MsgBox is modal) and keeps its text, which
''' Mono's message box holds in a private field.
''' </summary>
Friend Class MessageWatch
    Implements IDisposable
    Public Said As String
    Private ReadOnly Timer As New Windows.Forms.Timer With {.Interval = 100, .Enabled = True}

    Sub New()
        AddHandler Timer.Tick,
            Sub()
                Dim box As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
                If box Is Nothing Then Exit Sub
                Said = box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box)
                box.Close()
            End Sub
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Timer.Dispose()
    End Sub
End Class
