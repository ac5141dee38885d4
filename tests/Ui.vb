Imports System.IO
Imports System.Threading

''' <summary>
''' Drives the program as a user would: starts FrmInterface, answers the dialogs it opens and
''' waits for what it shows.
''' </summary>
Public Class Ui
    ''' <summary>Answers for the dialogs still to come, by dialog title, first come first used.</summary>
    Public Shared ReadOnly Answers As New List(Of KeyValuePair(Of String, Action(Of Form)))
    Private Shared _answerer As Threading.Timer
    Private Shared ReadOnly _answered As New HashSet(Of Form), _known As New HashSet(Of Form)

    Public Shared Sub Answer(title As String, act As Action(Of Form))
        SyncLock Answers
            Answers.Add(New KeyValuePair(Of String, Action(Of Form))(title, act))
        End SyncLock
    End Sub

    Private Shared Sub AnswerOpenDialogs()
        SyncLock Answers
            Try
                ' A dialog shown again keeps its handle and is not listed as open again: keep it.
                _known.UnionWith(Application.OpenForms.Cast(Of Form))
            Catch ex As InvalidOperationException
                Return
            End Try
            _known.RemoveWhere(Function(f) f.IsDisposed)
            For Each f In _known
                If Not f.Visible OrElse _answered.Contains(f) Then Continue For
                Dim i = Answers.FindIndex(Function(a) a.Key = f.Text)
                If i < 0 Then Continue For
                Dim act = Answers(i).Value
                Answers.RemoveAt(i)
                _answered.Add(f)
                Dim dialog = f
                Dim hidden As EventHandler = Nothing
                hidden = Sub()
                             SyncLock Answers
                                 _answered.Remove(dialog)
                             End SyncLock
                             RemoveHandler dialog.VisibleChanged, hidden
                         End Sub
                f.BeginInvoke(New MethodInvoker(Sub()
                                                    AddHandler dialog.VisibleChanged, hidden
                                                    act(dialog)
                                                End Sub))
            Next
        End SyncLock
    End Sub

    Public Shared Function Find(Of T As Control)(parent As Control, Optional text As String = Nothing) As T
        For Each c As Control In parent.Controls
            If TypeOf c Is T AndAlso (text Is Nothing OrElse c.Text = text) Then Return c
            Dim inner = Find(Of T)(c, text)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    Public Shared Sub Click(parent As Control, text As String)
        Find(Of Button)(parent, text).PerformClick()
    End Sub

    ''' <summary>Starts the program; port Nothing stands for a machine with no port listed.</summary>
    Public Shared Function Start(port As String) As FrmInterface
        If _answerer Is Nothing Then _answerer = New Threading.Timer(Sub() AnswerOpenDialogs(), Nothing, 100, 100)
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
        main.Show()
        Return main
    End Function

    Public Shared Sub WaitFor(done As Func(Of Boolean), Optional seconds As Integer = 30)
        Dim until = DateTime.Now.AddSeconds(seconds)
        While Not done()
            If DateTime.Now > until Then Throw New TimeoutException("Waited " & seconds & " s")
            Application.DoEvents()
            Thread.Sleep(10)
        End While
    End Sub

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
