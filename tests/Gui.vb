Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs test bodies on one long-lived UI thread, answers message boxes and reaches Form1's
''' handlers the way a key, a click or a menu does.
''' </summary>
Public Module Gui
    Private ReadOnly Work As New BlockingCollection(Of Action)
    Private UiThread As Thread

    Public Sub Run(ByVal body As Action)
        If UiThread Is Nothing Then
            UiThread = New Thread(Sub()
                                      For Each w As Action In Work.GetConsumingEnumerable()
                                          w()
                                      Next
                                  End Sub)
            UiThread.IsBackground = True
            UiThread.SetApartmentState(ApartmentState.STA)
            UiThread.Start()
        End If
        Dim failure As Exception = Nothing
        Dim done As New ManualResetEvent(False)
        Work.Add(Sub()
                     Try
                         Hashes.Initialize()
                         BitMask.Initialize()
                         body()
                     Catch ex As Exception
                         failure = ex
                     Finally
                         done.Set()
                     End Try
                 End Sub)
        done.WaitOne()
        If failure IsNot Nothing Then Throw New Exception(failure.ToString(), failure)
    End Sub

    Public Function Data(ByVal name As String) As String
        Return IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", name)
    End Function

    Private Main As Form1
    Public StartMessages As String

    ''' <summary>
    ''' The one main window, as the program keeps one puzzle a run, after File > New. The test
    ''' runner's own arguments reach it at its start as a file it cannot open; that message is kept.
    ''' </summary>
    Public Function MainForm() As Form1
        If Main Is Nothing Then
            Using d As New Dialogs("OK")
                Main = New Form1
                Main.Show()
                Application.DoEvents()
                StartMessages = d.All
            End Using
        End If
        Main.MenuNew.PerformClick()
        Return Main
    End Function

    Private StubProcess As Diagnostics.Process
    Public StubRelease As String

    ''' <summary>
    ''' Starts the stub server of stubs/ on 127.0.0.1:8917, where the tests' App.config points the
    ''' program, with a release file of the test run's own.
    ''' </summary>
    Public Sub StartStub()
        If StubProcess IsNot Nothing AndAlso Not StubProcess.HasExited Then Exit Sub
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        StubRelease = IO.Path.Combine(IO.Path.GetTempPath(), "sumocue-release.txt")
        IO.File.Copy(IO.Path.Combine(dir, "release.txt"), StubRelease, True)
        StubProcess = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("mono", """" & IO.Path.Combine(dir, "SumoCueStubs.exe") & """ serve 8917 /usr/share/dict/words """ & StubRelease & """") With {.UseShellExecute = False})
        AddHandler AppDomain.CurrentDomain.DomainUnload, Sub(sender, e) StopStub()
        For i As Integer = 1 To 100
            Try
                Using c As New Net.WebClient
                    c.DownloadString("http://127.0.0.1:8917/sumocheck.php")
                End Using
                Exit Sub
            Catch ex As Net.WebException
                Thread.Sleep(100)
            End Try
        Next
    End Sub

    Public Sub StopStub()
        If StubProcess IsNot Nothing AndAlso Not StubProcess.HasExited Then
            StubProcess.Kill()
            StubProcess.WaitForExit()
        End If
    End Sub

    Public Function PuzzleOf(ByVal f As Form1) As Puzzle
        Return CType(GetType(Form1).GetField("Puzzle", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), Puzzle)
    End Function

    ''' <summary>
    ''' File > Open..., with the file chosen in the dialog.
    ''' </summary>
    Public Function OpenedForm(ByVal file As String) As Form1
        Dim f As Form1 = MainForm()
        f.OpenDlg.FileName = file
        Using New Dialogs("Open")
            f.MenuOpen.PerformClick()
        End Using
        Assert.Equal("SumoCue [" + IO.Path.GetFileNameWithoutExtension(file) + "]", f.Text)
        Return f
    End Function

    Public Function [Protected](ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Dim t As Type = target.GetType()
        Do
            Dim m As MethodInfo = t.GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance)
            If m IsNot Nothing Then Return m.Invoke(target, args)
            t = t.BaseType
        Loop
    End Function

    Public Sub Press(ByVal f As Form1, ByVal key As Keys)
        [Protected](f, "OnKeyDown", New KeyEventArgs(key))
    End Sub

    Public Sub Type(ByVal f As Form1, ByVal text As String)
        For Each c As Char In text
            [Protected](f, "OnKeyPress", New KeyPressEventArgs(c))
        Next
    End Sub

    Public Sub Click(ByVal f As Form1, ByVal cell As Integer, Optional ByVal button As MouseButtons = MouseButtons.Left)
        Dim c As Cell = PuzzleOf(f).Cells(cell)
        [Protected](f.GridBox, "OnMouseDown", New MouseEventArgs(button, 1, c.X + 10, c.Y + 10, 0))
    End Sub
End Module

''' <summary>
''' While in use, answers each dialog (a message box or one of SumoCue's forms) with the button named
''' in answer (names split by |), after prepare has filled it in, and keeps each dialog's caption
''' and text.
''' </summary>
Public Class Dialogs
    Implements IDisposable

    Public Shown As New List(Of String)
    Private ReadOnly Answers() As String
    Private ReadOnly Prepare As Action(Of Form)
    Private WithEvents Timer As New System.Windows.Forms.Timer With {.Interval = 50}

    Public Sub New(ByVal answer As String, Optional ByVal prepare As Action(Of Form) = Nothing)
        Answers = answer.Split("|"c)
        Me.Prepare = prepare
        Timer.Start()
    End Sub

    Private Sub Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If TypeOf f Is Form1 OrElse Not f.Visible Then Continue For
            Dim text As String = f.Text
            For Each fi As FieldInfo In f.GetType().GetFields(BindingFlags.NonPublic Or BindingFlags.Instance)
                If fi.FieldType Is GetType(String) Then text &= "|" & CStr(fi.GetValue(f))
            Next
            Shown.Add(text)
            If Prepare IsNot Nothing Then Prepare(f)
            Dim b As Button = FindButton(f)
            If b IsNot Nothing Then b.PerformClick() Else f.Close()
        Next
    End Sub

    Private Function FindButton(ByVal parent As Control) As Button
        For Each c As Control In parent.Controls
            If TypeOf c Is Button AndAlso Answers.Contains(c.Text.Replace("&", "")) Then Return CType(c, Button)
            Dim b As Button = FindButton(c)
            If b IsNot Nothing Then Return b
        Next
        Return Nothing
    End Function

    Public ReadOnly Property All As String
        Get
            Return String.Join(Environment.NewLine, Shown)
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        Timer.Stop()
        Timer.Dispose()
    End Sub
End Class
