Imports System.IO
Imports System.Threading

''' <summary>
''' Drives the program as a user would: starts FrmInterface, answers the dialogs it opens and
''' waits for what it shows.
''' </summary>
Public Class Ui
    ''' <summary>Answers for the dialogs still to come, by dialog title, first come first used.</summary>
    Public Shared ReadOnly Answers As New List(Of KeyValuePair(Of String, Action(Of Form)))
    Private Shared _answerer As Thread
    Private Shared ReadOnly _answered As New Concurrent.ConcurrentDictionary(Of Form, Boolean), _known As New HashSet(Of Form)

    Public Shared Sub Answer(title As String, act As Action(Of Form))
        SyncLock Answers
            Answers.Add(New KeyValuePair(Of String, Action(Of Form))(title, act))
        End SyncLock
    End Sub

    Private Shared Sub AnswerOpenDialogs()
        Dim open As Form()
        Try
            open = Application.OpenForms.Cast(Of Form).ToArray()
        Catch ex As InvalidOperationException
            Return
        End Try
        Dim due As New List(Of KeyValuePair(Of Form, Action(Of Form)))
        ' Only the lists are locked: the dialogs are called outside, so no thread waits on another's lock.
        SyncLock Answers
            ' A dialog shown again keeps its handle and is not listed as open again: keep it.
            _known.UnionWith(open)
            _known.RemoveWhere(Function(f) f.IsDisposed)
            For Each f In _known
                If Not f.Visible OrElse Not f.IsHandleCreated OrElse _answered.ContainsKey(f) Then Continue For
                Dim i = Answers.FindIndex(Function(a) a.Key = f.Text)
                If i < 0 Then Continue For
                due.Add(New KeyValuePair(Of Form, Action(Of Form))(f, Answers(i).Value))
                Answers.RemoveAt(i)
                _answered(f) = True
            Next
        End SyncLock
        For Each pair In due
            Dim dialog = pair.Key, act = pair.Value
            Dim hidden As EventHandler = Nothing
            hidden = Sub()
                         _answered.TryRemove(dialog, Nothing)
                         RemoveHandler dialog.VisibleChanged, hidden
                     End Sub
            dialog.BeginInvoke(New MethodInvoker(Sub()
                                                     AddHandler dialog.VisibleChanged, hidden
                                                     act(dialog)
                                                 End Sub))
        Next
    End Sub

    Public Shared Function Find(Of T As Control)(parent As Control, Optional text As String = Nothing) As T
        For Each c As Control In parent.Controls
            If TypeOf c Is T AndAlso (text Is Nothing OrElse c.Text = text) Then Return c
            Dim inner = Find(Of T)(c, text)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    ''' <summary>Clicks as the mouse does, focus first: a text box gives up its caret on its own thread.</summary>
    Public Shared Sub Click(parent As Control, text As String)
        Dim btn = Find(Of Button)(parent, text)
        btn.Focus()
        btn.PerformClick()
    End Sub

    ''' <summary>Starts the program; port Nothing stands for a machine with no port listed.</summary>
    Public Shared Function Start(port As String) As FrmInterface
        If _answerer Is Nothing Then
            _answerer = New Thread(Sub()
                                       Do
                                           Thread.Sleep(100)
                                           AnswerOpenDialogs()
                                       Loop
                                   End Sub) With {.IsBackground = True}
            _answerer.Start()
        End If
        ' Answers a failed test left unused are not given to this one's dialogs.
        SyncLock Answers
            Answers.Clear()
        End SyncLock
        Answer("Select Com Port", Sub(d)
                                      Dim ports = Find(Of ComboBox)(d)
                                      If port Is Nothing Then ports.Items.Clear() Else ports.SelectedItem = port
                                      Click(d, "Done")
                                  End Sub)
        ' What the program holds is new at each start.
        Array.Clear(Toc, 0, Toc.Length)
        Array.Clear(ShowBuffer, 0, ShowBuffer.Length)
        ShowCount = 0
        AmbientMode = False
        AudioClipCount = 0
        AudioPackageSize = 0
        ProjectName = ""
        Dim main As New FrmInterface
        ' The file dialog opens where the last one was left; were that folder gone, it would stop with a message.
        main.OpenFileDialog1.InitialDirectory = Path.GetTempPath()
        main.Show()
        Return main
    End Function

    ''' <summary>
    ''' Pumps this thread's messages until done, but not while the program shows a dialog on
    ''' DataReceived's thread: Mono has one caret, blinked on whichever thread started it, and two
    ''' threads drawing it crash the process.
    ''' </summary>
    Public Shared Sub WaitFor(done As Func(Of Boolean), Optional seconds As Integer = 30)
        Dim until = DateTime.Now.AddSeconds(seconds)
        While Not done()
            If DateTime.Now > until Then Throw New TimeoutException("Waited " & seconds & " s")
            If Not DialogOnAnotherThread() Then Application.DoEvents()
            Thread.Sleep(10)
        End While
    End Sub

    Private Shared Function DialogOnAnotherThread() As Boolean
        Try
            Return Application.OpenForms.Cast(Of Form).Any(Function(f) f.Visible AndAlso f.Modal AndAlso f.InvokeRequired)
        Catch ex As InvalidOperationException
            Return True
        End Try
    End Function

    Public Shared Function Status(main As FrmInterface, n As Integer) As String
        Return main.Controls.OfType(Of StatusStrip).First().Items("ToolStripStatusLabel" & n).Text
    End Function

    Public Shared Function Button(main As FrmInterface, name As String) As Button
        Return main.Controls.Find(name, True)(0)
    End Function

    ''' <summary>Brings the button's tab to the front and clicks it.</summary>
    Public Shared Sub Press(main As FrmInterface, name As String)
        Dim btn = Button(main, name)
        Dim page = DirectCast(btn.Parent, TabPage)
        DirectCast(page.Parent, TabControl).SelectedTab = page
        btn.PerformClick()
    End Sub

    ''' <summary>Answers the next file dialog with these files.</summary>
    Public Shared Sub PickFiles(title As String, ParamArray files As String())
        Answer(title, Sub(d)
                          Dim fileName = d.Controls.OfType(Of ComboBox).First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown)
                          fileName.Text = String.Join(" ", files.Select(Function(f) """" & f & """"))
                          Click(d, "Open")
                      End Sub)
    End Sub

    ''' <summary>Answers the folder dialog with dir, the project name box with name and the message after it.</summary>
    Public Shared Sub CreateProject(main As FrmInterface, dir As String, name As String)
        ProjectName = ""
        main.FolderBrowserDialog1.SelectedPath = dir
        Answer("Browse For Folder", Sub(d) Click(d, "OK"))
        Answer("New Project", Sub(d)
                                  Find(Of TextBox)(d).Text = name
                                  Click(d, "OK")
                              End Sub)
        Answer("Project Creation Status", Sub(d) Click(d, "OK"))
    End Sub

    Public Shared Function NewFolder() As String
        Dim dir = Path.Combine(Path.GetTempPath(), "iu-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function
End Class
