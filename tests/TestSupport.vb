Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports LorroZo.TELTANORNetBase
Imports TELTANORNetRestClients
Imports TELTANORNetRestClients.DTO.SysCtl.Attachments

''' <summary>
''' What the tests share: the Web API stand-in started once in this process on a free loopback
''' port, the log-in as the calling program does it, and answers to the dialogs that the code
''' under test opens while it waits in them.
''' </summary>
Public Module TestSupport

    Private _Server As WebApi.WebApiServer
    Private _Url As String
    Private _KeyCount As Integer
    Public DataFolder As String

    Public Sub LogIn(Optional ByVal user As String = "EXAMPLE")
        If _Server Is Nothing Then
            Dim probe As New TcpListener(IPAddress.Loopback, 0)
            probe.Start()
            Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
            probe.Stop()
            _Server = New WebApi.WebApiServer(port, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "usersecs.txt"))
            _Server.Start()
            _Url = "http://127.0.0.1:" & port & "/api"
            DataFolder = Path.Combine(Path.GetTempPath(), "LorroZoTests" & port)
            TELTANORGlobal.TELTANORPathDataQCCUser = DataFolder
        End If
        TELTANORClass.WEBAPIURL = _Url
        TELTANORClass.UserName = user
        TELTANORClass.ServerUserName = user
        TELTANORClass.UserDiNo = "01"
        TELTANORClass.UserYear = "25"
        Assert.True(GlobalAPICalls.InitializeRestClientBaseUrl())
    End Sub

    ''' <summary>A record key no other test uses.</summary>
    Public Function NewKey() As String
        _KeyCount += 1
        Return "K" & _KeyCount & "-" & DateTime.Now.Ticks Mod 100000
    End Function

    Public Function Parms(ByVal key As String, ParamArray docTypes() As String) As List(Of AttachmemtParms)
        Return docTypes.Select(Function(t) New AttachmemtParms With {.DocType = t, .DocRef = key}).ToList
    End Function

    ''' <summary>Puts an attachment on the server, as another user's upload would.</summary>
    Public Sub Upload(ByVal appId As String, ByVal docType As String, ByVal key As String, ByVal fileType As String, ByVal description As String, ByVal data As Byte())
        Dim reply As AttachmentsUploadDto = Nothing
        Dim errorMessage As String = ""
        Dim request As New AttachmentsUploadRequestQCCDto With {.AppId = appId, .DiNo = 1, .YrNo = 2025, .DocType = docType, .Key = key,
                                                                 .FileType = fileType, .Description = description, .AttachmentFile = data}
        Assert.True(New WebApiSyncCalls(Of AttachmentsUploadDto)().AddSingleRecord("/Attachments/UploadAttachmentDataQCC", reply, errorMessage, request), errorMessage)
    End Sub

    ''' <summary>Marks the attachment deleted on the server; one already marked is removed for good.</summary>
    Public Sub DeleteOnServer(ByVal docId As String, ByVal key As String)
        Assert.True(New WebApiSyncCalls(Of String)().DeleteSingleRecord($"/Attachments/DeleteAttachmentData/{docId}/{key}/Y", ""))
    End Sub

    ''' <summary>Lets the form's events run.</summary>
    Public Sub Pump(Optional ByVal milliseconds As Integer = 300)
        Dim until As DateTime = DateTime.Now.AddMilliseconds(milliseconds)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop While DateTime.Now < until
    End Sub

    Public Function Grid(ByVal form As Form, ByVal name As String) As DataGridView
        Return CType(form.Controls.Find(name, True)(0), DataGridView)
    End Function

    Public Function Cells(ByVal gridView As DataGridView, ByVal column As String) As List(Of String)
        Return gridView.Rows.Cast(Of DataGridViewRow).Select(Function(r) Convert.ToString(r.Cells(column).Value)).ToList
    End Function

    Public Sub SelectRow(ByVal gridView As DataGridView, ByVal column As String, ByVal value As String)
        Dim row = gridView.Rows.Cast(Of DataGridViewRow).First(Function(r) Convert.ToString(r.Cells(column).Value).Trim = value)
        gridView.CurrentCell = row.Cells.Cast(Of DataGridViewCell).First(Function(c) c.Visible)
    End Sub

    ''' <summary>One answer to a dialog: which form it takes, and what the user does there.</summary>
    Public Class DialogStep
        Public Match As Func(Of Form, Boolean)
        Public Act As Action(Of Form)
    End Class

    Public Function Answer(Of T As Form)(ByVal act As Action(Of T)) As DialogStep
        Return New DialogStep With {.Match = Function(f) TypeOf f Is T, .Act = Sub(f) act(CType(f, T))}
    End Function

    ''' <summary>Answers a message box with the button of that text, handing on its caption and text.</summary>
    Public Function AnswerMessage(ByVal button As String, Optional ByVal seen As Action(Of String, String) = Nothing) As DialogStep
        Return New DialogStep With {
            .Match = Function(f) f.GetType.Name = "MessageBoxForm",
            .Act = Sub(f)
                       Dim text = f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)
                       If seen IsNot Nothing Then seen(f.Text, CStr(text))
                       ClickButton(f, button)
                   End Sub}
    End Function

    ''' <summary>Picks the file in the open file dialog.</summary>
    Public Function AnswerFileDialog(ByVal fileName As String) As DialogStep
        Return New DialogStep With {
            .Match = Function(f) AllControls(f).OfType(Of Button).Any(Function(b) b.Text.Replace("&", "") = "Open"),
            .Act = Sub(f)
                       AllControls(f).OfType(Of ComboBox).First(Function(c) c.Name = "fileNameComboBox" OrElse c.DropDownStyle = ComboBoxStyle.DropDown).Text = fileName
                       ClickButton(f, "Open")
                   End Sub}
    End Function

    Public Sub ClickButton(ByVal form As Form, ByVal text As String)
        AllControls(form).OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = text).PerformClick()
    End Sub

    Private Function AllControls(ByVal parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    ''' <summary>
    ''' Runs the answers, in turn, on the dialogs that open from now on; a dialog still open after
    ''' 20 seconds is closed, so that a test fails instead of hanging. Returns the answers not used.
    ''' </summary>
    Public Function Expect(ParamArray steps() As DialogStep) As Queue(Of DialogStep)
        Dim queue As New Queue(Of DialogStep)(steps)
        Watch(queue, DateTime.Now)
        Return queue
    End Function

    ''' <summary>
    ''' Each answer gets a timer of its own: a timer does not tick again while its tick waits in
    ''' the dialog that its answer opens.
    ''' </summary>
    Private Sub Watch(ByVal queue As Queue(Of DialogStep), ByVal started As DateTime)
        Dim timer As New Timer With {.Interval = 100}
        Dim seen As Form = Nothing
        AddHandler timer.Tick,
            Sub()
                If DateTime.Now - started > TimeSpan.FromSeconds(20) Then
                    timer.Stop()
                    For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList
                        f.DialogResult = DialogResult.Cancel
                    Next
                    Return
                End If
                ' A dialog is answered on the tick after the one that first sees it, once it waits for the user.
                Dim shown = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso queue.Peek.Match(f))
                Dim answered = If(shown Is seen, shown, Nothing)
                seen = shown
                If answered IsNot Nothing Then
                    timer.Stop()
                    Dim answerStep = queue.Dequeue()
                    If queue.Count > 0 Then Watch(queue, started)
                    answerStep.Act(answered)
                End If
            End Sub
        timer.Start()
    End Sub

End Module

''' <summary>A test that opens forms: logged in as the example user, and nothing left open after it.</summary>
Public MustInherit Class FormTests
    Implements IDisposable

    Public Sub New()
        LogIn()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f In Application.OpenForms.Cast(Of Form).ToList
            f.Dispose()
        Next
        Pump(50)
        LogIn()
    End Sub

End Class
