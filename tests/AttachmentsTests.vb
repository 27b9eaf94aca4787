Imports System.IO
Imports System.Text

''' <summary>Manage Attachments: the jobs of frmAttachments and its upload and change dialogs.</summary>
Public Class AttachmentsTests
    Inherits FormTests

    ''' <summary>
    ''' xUnit makes a new class instance for each test, so every test draws its own key from NewKey;
    ''' all uploads and every form opened in the test use it, and that keeps one test's records out
    ''' of another's lists.
    ''' </summary>
    Private ReadOnly _Key As String = NewKey()
    ''' <summary>
    ''' The same application id goes to both Upload and the form, so the records uploaded here match
    ''' what the form asks for.
    ''' </summary>
    Private ReadOnly _App As String = "AP"

    ''' <summary>
    ''' The doc types become the security parameters through Parms with the test's key. Show and
    ''' Pump run before the form is returned because callers read the grid and buttons right away.
    ''' </summary>
    Private Function Open(ParamArray docTypes() As String) As frmAttachments
        Dim form As New frmAttachments(TELTANORNetBase.TELTANORClass.UserName, 1, "Central", 25, Parms(_Key, docTypes), _App)
        form.Show()
        Pump()
        Return form
    End Function

    <Fact>
    Public Sub ListsTheRecordsAttachmentsOfTheDocTypesSecurityAllows()
        ' The fourth upload uses a different key, so it must not appear even though REQ is
        ' allowed.
        Upload(_App, "REQ", _Key, "TXT", "requisition", {1})
        Upload(_App, "PO", _Key, "PDF", "order", {2})
        Upload(_App, "CM", _Key, "PDF", "credit memo", {3})
        Upload(_App, "REQ", "other", "PDF", "another record", {4})
        Dim changed As List(Of String) = Nothing
        ' CM is passed to the form and has a row, yet that row is expected missing; only the REQ
        ' and PO rows remain, in upload order.
        Dim form = Open("REQ", "PO", "CM", "PV")
        ' The handler is attached after Open, so only the refresh below can set changed; it is
        ' expected to name REQ and PO and nothing else.
        AddHandler form.RecordsChanged, Sub(docTypes) changed = docTypes.ToList

        Assert.Equal({"requisition", "order"}, Cells(Grid(form, "grdMain"), "Description"))
        form.tsbRefresh.PerformClick()
        Assert.Equal({"REQ", "PO"}, changed)
    End Sub

    ''' <summary>
    ''' Reads the bytes the server holds for the row with this description, bypassing the form.
    ''' First throws if no row has that description. The REST client call returns False on any
    ''' server error, which fails the Assert.True.
    ''' </summary>
    Private Function ServerBytes(ByVal form As frmAttachments, ByVal description As String) As String
        Dim docId = Grid(form, "grdMain").Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("Description").Value) = description).Cells("DocID").Value
        Dim data As Byte() = Nothing
        Assert.True(New TELTANORNetRestClients.WebApiSyncCalls(Of Byte())().GetSingleRecordAsByteArray($"/Attachments/RetrieveAttachmentData/{docId}/{_Key}", data, ""))
        Return Encoding.UTF8.GetString(data)
    End Function

    <Fact>
    Public Sub ViewAttachmentDownloadsItIntoTheTempFolderAndCountsTheView()
        Upload(_App, "REQ", _Key, "TXT", "minutes", Encoding.ASCII.GetBytes("the minutes"))
        Dim form = Open("REQ")
        Dim docId = Cells(Grid(form, "grdMain"), "DocID")(0)
        SelectRow(Grid(form, "grdMain"), "DocID", docId)

        ' The download is named after the DocID, with the FileType as the extension; for example,
        ' DocID 7 of type TXT gives temp\7.TXT.
        form.tsbDisplayFile.PerformClick()
        Assert.Equal("the minutes", File.ReadAllText(Path.Combine(DataFolder, "temp", docId & ".TXT")))
        ' The view is counted on the server, so the grid shows it only after a refresh. It is
        ' expected under the user name EXAMPLE.
        form.tsbRefresh.PerformClick()
        Assert.Equal({"1"}, Cells(Grid(form, "grdMain"), "TimesViewed"))
        Assert.Equal({"EXAMPLE"}, Cells(Grid(form, "grdMain"), "LastUser"))
    End Sub

    <Fact>
    Public Sub UploadFilePicksAFileAndTheListShowsIt()
        Dim fileName = Path.Combine(DataFolder, "budget.txt")
        File.WriteAllText(fileName, "budget lines")
        Dim form = Open("REQ", "PO")

        ' The answers are registered before the click that needs them: first the file dialog, then
        ' frmUploadFileQuick, whose save is pressed. The list Expect returns is asserted empty, so
        ' both answers must be used.
        Dim unused = Expect(AnswerFileDialog(fileName), Answer(Of frmUploadFileQuick)(Sub(f) f.tsbSave.PerformClick()))
        form.tsbImport.PerformClick()
        Assert.Empty(unused)
        ' The description defaults to the file's full path, the type comes from the .txt
        ' extension, and the doc type is expected to be REQ, the first one passed to Open.
        Assert.Equal({fileName}, Cells(Grid(form, "grdMain"), "Description"))
        Assert.Equal({"TXT"}, Cells(Grid(form, "grdMain"), "FileType"))
        Assert.Equal({"REQ"}, Cells(Grid(form, "grdMain"), "DocType"))
        Assert.Equal("budget lines", ServerBytes(form, fileName))
    End Sub

    <Fact>
    Public Sub UploadRefusesAFileOverTheDocTypesSizeInKB()
        Dim fileName = Path.Combine(DataFolder, "big.pdf")
        ' In VB the number in New Byte(n) is the upper bound, so this file holds 500 * 1024 + 1 =
        ' 512001 bytes, one byte over 500 KB.
        File.WriteAllBytes(fileName, New Byte(500 * 1024) {})
        Dim form = Open("REQ")
        Dim message As String = Nothing
        Dim saveEnabled As Boolean = True

        ' The size message is expected while the upload dialog loads; the dialog then shows with
        ' save disabled and is closed without saving, so nothing reaches the grid.
        Expect(AnswerFileDialog(fileName), AnswerMessage("OK", Sub(caption, text) message = text),
               Answer(Of frmUploadFileQuick)(Sub(f)
                                                 saveEnabled = f.tsbSave.Enabled
                                                 f.Close()
                                             End Sub))
        form.tsbImport.PerformClick()
        Assert.Equal("The file length exceeds the maximum allowed size.", message)
        Assert.False(saveEnabled)
        Assert.Equal(0, Grid(form, "grdMain").RowCount)
    End Sub

    <Fact>
    Public Sub UploadOfAFileOfNoListedTypeAsksForAFileType()
        Dim fileName = Path.Combine(DataFolder, "figures.csv")
        File.WriteAllText(fileName, "1,2")
        Dim form = Open("REQ")
        Dim message As String = Nothing

        ' Save is pressed once and the message is expected then. The upload dialog must still be
        ' open afterwards for the fourth answer, which closes it.
        Expect(AnswerFileDialog(fileName), Answer(Of frmUploadFileQuick)(Sub(f) f.tsbSave.PerformClick()),
               AnswerMessage("OK", Sub(caption, text) message = text), Answer(Of frmUploadFileQuick)(Sub(f) f.Close()))
        form.tsbImport.PerformClick()
        Assert.Equal("A file type must be selected.", message)
        Assert.Equal(0, Grid(form, "grdMain").RowCount)
    End Sub

    <Fact>
    Public Sub AttachReferenceKeepsTheAddressAsAnInternetShortcut()
        Dim form = Open("REQ")

        Expect(Answer(Of frmUploadFileQuick)(Sub(f)
                                                 f.txtURL.Text = "https://docs.example/spec"
                                                 f.txtDesc.Text = "Specification"
                                                 f.tsbSave.PerformClick()
                                             End Sub))
        form.tsbURL.PerformClick()
        Assert.Equal({"URL"}, Cells(Grid(form, "grdMain"), "FileType"))
        ' The server's copy is the typed address behind the Internet Shortcut head, not the bare
        ' address.
        Assert.Equal("[InternetShortcut]" & vbCrLf & "URL=https://docs.example/spec", ServerBytes(form, "Specification"))
    End Sub

    <Fact>
    Public Sub ChangeReferenceShowsTheStoredReferenceAndSavesTheEdit()
        ' This row is uploaded with FileType URL and the bare address bytes, but the dialog is
        ' expected to show just the address and the description.
        Upload(_App, "REQ", _Key, "URL", "Old link", Encoding.ASCII.GetBytes("https://old.example/a"))
        Dim form = Open("REQ")
        SelectRow(Grid(form, "grdMain"), "Description", "Old link")
        Dim shown As String = Nothing
        Dim fits As Boolean

        Expect(Answer(Of frmUploadFileChange)(Sub(f)
                                                  shown = f.txtURL.Text & "|" & f.txtDesc.Text
                                                  ' Checks the layout: the group box must lie inside
                                                  ' the form's client area, and the description box
                                                  ' inside the group box.
                                                  fits = f.ClientRectangle.Contains(f.GroupBox1.Bounds) AndAlso f.GroupBox1.ClientRectangle.Contains(f.txtDesc.Bounds)
                                                  f.txtURL.Text = "https://new.example/b"
                                                  f.txtDesc.Text = "New link"
                                                  f.tsbSave.PerformClick()
                                              End Sub))
        form.tsbChangeURL.PerformClick()
        Assert.Equal("https://old.example/a|Old link", shown)
        Assert.True(fits)
        Assert.Equal({"New link"}, Cells(Grid(form, "grdMain"), "Description"))
        ' Both the grid and the server's bytes must reflect the edit, and the new address is
        ' stored as a shortcut again.
        Assert.Equal("[InternetShortcut]" & vbCrLf & "URL=https://new.example/b", ServerBytes(form, "New link"))
    End Sub

    <Fact>
    Public Sub ChangeDescriptionShowsTheNewTextInTheGrid()
        Upload(_App, "REQ", _Key, "PDF", "draft", {1})
        Upload(_App, "REQ", _Key, "PDF", "scan", {2})
        Dim form = Open("REQ")
        SelectRow(Grid(form, "grdMain"), "Description", "scan")

        Expect(Answer(Of frmUploadChgDesc)(Sub(f)
                                               f.txtDesc.Text = "signed scan"
                                               f.tsbSave.PerformClick()
                                           End Sub))
        form.tsbChangeDesc.PerformClick()
        ' The edited row keeps its place after the change and after a refresh, which shows the
        ' server kept the new text.
        Assert.Equal({"draft", "signed scan"}, Cells(Grid(form, "grdMain"), "Description"))
        form.tsbRefresh.PerformClick()
        Assert.Equal({"draft", "signed scan"}, Cells(Grid(form, "grdMain"), "Description"))
    End Sub

    <Fact>
    Public Sub ServerErrorMessageReachesTheUser()
        Upload(_App, "REQ", _Key, "PDF", "gone soon", {1})
        Dim form = Open("REQ")
        Dim docId = Cells(Grid(form, "grdMain"), "DocID")(0)
        ' Deleted twice on the server: the first call marks the record and the second removes it,
        ' while the form's grid still lists the row.
        DeleteOnServer(docId, _Key)
        DeleteOnServer(docId, _Key)
        Dim message As String = Nothing
        SelectRow(Grid(form, "grdMain"), "DocID", docId)

        Expect(Answer(Of frmUploadChgDesc)(Sub(f)
                                               f.txtDesc.Text = "renamed"
                                               f.tsbSave.PerformClick()
                                           End Sub),
               AnswerMessage("OK", Sub(caption, text) message = text),
               Answer(Of frmUploadChgDesc)(Sub(f) f.Close()))
        form.tsbChangeDesc.PerformClick()
        ' The message shown is expected to be the server's own error text, unchanged; after it the
        ' dialog is still open and is closed by the third answer.
        Assert.Equal($"Attachment {docId} not found", message)
    End Sub

    <Fact>
    Public Sub DeleteMarksThenRemovesAfterYesAndUndeleteClearsTheMark()
        Upload(_App, "REQ", _Key, "PDF", "contract", {1})
        Dim form = Open("REQ")
        Dim grd = Grid(form, "grdMain")
        ' The row is selected again before each click, so no step relies on the selection
        ' surviving the previous action's reload.
        SelectRow(grd, "Description", "contract")

        form.tsbDelete.PerformClick()
        Assert.Equal({"Y"}, Cells(grd, "Deleted"))
        Assert.Equal("Record deleted", CType(form.Controls("ssTELTANORStatus"), StatusStrip).Items(0).Text)
        SelectRow(grd, "Description", "contract")
        form.tsbUnDelete.PerformClick()
        Assert.Equal({"N"}, Cells(grd, "Deleted"))
        SelectRow(grd, "Description", "contract")
        form.tsbDelete.PerformClick()
        SelectRow(grd, "Description", "contract")
        Dim question As String = Nothing
        ' A delete on a row already marked Y asks for confirmation; answering Yes removes the
        ' record, and the grid is expected to be empty.
        Expect(AnswerMessage("Yes", Sub(caption, text) question = text))
        form.tsbDelete.PerformClick()
        Assert.Equal("Are you sure you want to permanently delete this attachment?", question)
        Assert.Equal(0, grd.RowCount)
    End Sub

    <Fact>
    Public Sub UserWhoIsNotTheSuperUserSeesNoDeletedRowsAndCannotUndelete()
        Upload(_App, "REQ", _Key, "PDF", "kept", {1})
        Upload(_App, "REQ", _Key, "PDF", "deleted", {2})
        ' The form opened as the default user only supplies the DocID of the second row; that form
        ' is left open.
        Dim docId = Cells(Grid(Open("REQ"), "grdMain"), "DocID")(1)
        DeleteOnServer(docId, _Key)
        LogIn("CLERK")

        Dim form = Open("REQ")
        ' CLERK sees only the row that is not deleted, and neither the undelete button nor the
        ' Deleted column is visible.
        Assert.Equal({"kept"}, Cells(Grid(form, "grdMain"), "Description"))
        Assert.False(form.tsbUnDelete.Visible)
        Assert.False(Grid(form, "grdMain").Columns("Deleted").Visible)
    End Sub

    <Fact>
    Public Sub ViewOnlyDocTypesAreListedButNotOfferedForUpload()
        Upload(_App, "PM", _Key, "PDF", "payment", {1})
        ' PM is passed and its row is listed. PM is also missing from the doc types offered for
        ' upload, while REQ and PO keep their order.
        Dim form = Open("REQ", "PM", "PO")
        Dim offered As List(Of String) = Nothing

        Expect(Answer(Of frmUploadFileQuick)(Sub(f)
                                                 offered = f.cboDocType.Items.Cast(Of DataRowView).Select(Function(r) CStr(r("Value"))).ToList
                                                 f.Close()
                                             End Sub))
        form.tsbURL.PerformClick()
        Assert.Equal({"payment"}, Cells(Grid(form, "grdMain"), "Description"))
        Assert.Equal({"REQ", "PO"}, offered)
    End Sub

    <Fact>
    Public Sub UserWithoutFullAccessOnlyViewsAndUserWithoutSecurityRowsStillOpensTheForm()
        Upload(_App, "PO", _Key, "URL", "link", Encoding.ASCII.GetBytes("https://po.example/x"))
        LogIn("CLERK")
        Dim form = Open("PO")
        SelectRow(Grid(form, "grdMain"), "Description", "link")
        ' CLERK can see the row but every editing button stays disabled, even with a row selected.
        Assert.Equal({False, False, False, False, False}, {form.tsbImport.Enabled, form.tsbURL.Enabled, form.tsbDelete.Enabled, form.tsbChangeDesc.Enabled, form.tsbChangeURL.Enabled})
        form.Close()

        LogIn("NOBODY")
        ' NOBODY gets no rows although a PO record exists for this key, yet the form still opens
        ' without failing.
        form = Open("PO")
        Assert.Equal(0, Grid(form, "grdMain").RowCount)
        Assert.False(form.tsbUnDelete.Visible)
    End Sub

    <Fact>
    Public Sub SecondConstructorTakesTheSuperUserFlagAsPassed()
        Upload(_App, "REQ", _Key, "PDF", "deleted", {1})
        ' A form opened as the default user is used only to learn the DocID before the record is
        ' deleted.
        Dim docId = Cells(Grid(Open("REQ"), "grdMain"), "DocID")(0)
        DeleteOnServer(docId, _Key)
        For Each superUser In {True, False}
            ' With this constructor the super-user flag comes from the caller: True lists the
            ' deleted row, and False hides it.
            Dim form As New frmAttachments("EXAMPLE", 1, "Central", 25, Parms(_Key, "REQ"), _App, False, superUser, Parms(_Key, "REQ"))
            form.Show()
            Pump()
            Assert.Equal(If(superUser, 1, 0), Grid(form, "grdMain").RowCount)
            form.Close()
        Next
    End Sub

    <Fact>
    Public Sub GridOutputWritesTheShownColumnsAndRowsAndPrintFormShowsThePreview()
        Upload(_App, "REQ", _Key, "PDF", "invoice ""A""", {1})
        Dim form = Open("REQ")
        Dim before = Directory.GetFiles(Path.Combine(DataFolder, "temp"), "grdMain_*.csv")

        form.tsbPrintGrid.PerformClick()
        ' Single requires exactly one new CSV since the snapshot taken before the click; a second
        ' new file or none throws.
        Dim written = Directory.GetFiles(Path.Combine(DataFolder, "temp"), "grdMain_*.csv").Except(before).Single
        Dim lines = File.ReadAllLines(written)
        Assert.StartsWith("""Doc Type"",""Doc ID"",""Doc Date"",""Description"",""Type""", lines(0))
        Assert.StartsWith("""REQ"",", lines(1))
        ' CSV quoting doubles the embedded quotes, so the description invoice "A" is written as
        ' "invoice ""A""".
        Assert.Contains(",""invoice """"A"""""",""PDF"",", lines(1))
        ' Two lines: the header and the one uploaded row.
        Assert.Equal(2, lines.Length)
        Dim unused = Expect(Answer(Of PrintPreviewDialog)(Sub(f) f.Close()))
        form.tsbPrintForm.PerformClick()
        Assert.Empty(unused)
    End Sub

    <Fact>
    Public Sub WindowAndGridLayoutComeBackOnTheNextOpening()
        Dim form = Open("REQ")
        ' The size and column width are changed and the form is closed, and the next Open is
        ' expected to bring back exactly these values.
        form.Bounds = New Rectangle(40, 30, 900, 500)
        Grid(form, "grdMain").Columns("Description").Width = 321
        form.Close()

        form = Open("REQ")
        Assert.Equal(New Rectangle(40, 30, 900, 500), form.Bounds)
        Assert.Equal(321, Grid(form, "grdMain").Columns("Description").Width)
    End Sub

End Class
