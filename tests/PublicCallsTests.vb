Imports System.IO
Imports System.Text

''' <summary>The public calls: ModGlobal, GlobalAPICalls, frmProgress and the year rule.</summary>
Public Class PublicCallsTests
    Inherits FormTests

    ''' <summary>
    ''' A fresh key keeps this test's uploads apart from every other test's attachments.
    ''' </summary>
    Private ReadOnly _Key As String = NewKey()

    ''' <summary>
    ''' One call covers all listed document types. The upload under "other" is excluded, and CM,
    ''' which has nothing, adds no rows.
    ''' </summary>
    <Fact>
    Public Sub GetAttachmentListGivesOneTableOfAllParameters()
        Upload("GL", "REQ", _Key, "PDF", "first", {1})
        Upload("GL", "PO", _Key, "TXT", "second", {2})
        Upload("GL", "PO", "other", "TXT", "not this record", {3})

        Dim table = GetAttachmentList("EXAMPLE", 1, 25, Parms(_Key, "REQ", "PO", "CM"), "GL")
        Assert.Equal({"REQ|first|PDF", "PO|second|TXT"}, table.Rows.Cast(Of DataRow).Select(Function(r) $"{r("gDocType")}|{r("gDescription")}|{r("gFileType")}"))
    End Sub

    ''' <summary>
    ''' A Nothing result means success, and the downloaded file is named after the document id and
    ''' file type, in the temp folder under DataFolder.
    ''' </summary>
    <Fact>
    Public Sub DisplaySelectedFileDownloadsIntoTempAndOpensIt()
        Upload("GL", "REQ", _Key, "TXT", "to display", Encoding.ASCII.GetBytes("shown text"))
        Dim docId = GetAttachmentList("EXAMPLE", 1, 25, Parms(_Key, "REQ"), "GL").Rows(0)("gDocID").ToString

        Assert.Null(DisplaySelectedFile(IntPtr.Zero, docId, _Key, "REQ", "TXT"))
        Assert.Equal("shown text", File.ReadAllText(Path.Combine(DataFolder, "temp", docId & ".TXT")))
    End Sub

    ''' <summary>
    ''' LogIn sets the district to "01", giving 1; "07" gives 7.
    ''' </summary>
    <Fact>
    Public Sub LogonDistrictComesFromTheLogIn()
        Assert.Equal("01", GlobalAPICalls.GetLogonDistrict)
        Assert.Equal(1, GlobalAPICalls.GetLogonDistrictAsInteger)
        Assert.Equal(7, GlobalAPICalls.GetDistrictAsInteger("07"))
    End Sub

    ''' <summary>
    ''' Each refused address must return False and show a message; the test's Dispose logs in again
    ''' to restore the address.
    ''' </summary>
    <Fact>
    Public Sub InitializeRestClientBaseUrlRefusesAnEmptyDefaultOrUnsetAddress()
        For Each url In {"", " not set ", "https://WEBAPI-MS.example/api"}
            TELTANORNetBase.TELTANORClass.WEBAPIURL = url
            Dim message As String = Nothing
            Expect(AnswerMessage("OK", Sub(caption, text) message = text))
            Assert.False(GlobalAPICalls.InitializeRestClientBaseUrl())
            Assert.StartsWith("Failed login to the API", message)
        Next
    End Sub

    ''' <summary>
    ''' The progress form is centred within the host's client area, measured from the host's outer
    ''' position, with one pixel of leeway for integer halving. 140 is out of range and leaves the
    ''' bar at 40.
    ''' </summary>
    <Fact>
    Public Sub ProgressIsCentredOverTheFormWithCaptionAndPercentage()
        Dim host As New Form With {.StartPosition = FormStartPosition.Manual, .Bounds = New Rectangle(100, 50, 800, 600)}
        host.Show()
        Dim progress As New frmProgress()
        progress.Show()

        progress.CenterForm(host)
        progress.SetFormCaption("Loading attachments")
        progress.UpdateStatusPercent(40)
        progress.UpdateStatusPercent(140)
        Assert.InRange(progress.Left - host.Left, (host.ClientSize.Width - progress.Width) \ 2 - 1, (host.ClientSize.Width - progress.Width) \ 2 + 1)
        Assert.InRange(progress.Top - host.Top, (host.ClientSize.Height - progress.Height) \ 2 - 1, (host.ClientSize.Height - progress.Height) \ 2 + 1)
        Assert.Equal("Loading attachments", progress.Text)
        Assert.Equal(40, progress.ProgressBar1.Value)
        Assert.Equal("40%", progress.Percent.Text)
    End Sub

    ''' <summary>
    ''' Two digits gain the century ("25" gives "2025", "95" gives "1995"), four digits pass
    ''' unchanged, and non-numeric text gives Nothing.
    ''' </summary>
    <Fact>
    Public Sub FullYearComesFromTwoDigits()
        Assert.Equal("2025", ModGlobal.getFullYear("25"))
        Assert.Equal("1999", ModGlobal.getFullYear("1999"))
        Assert.Equal("1995", ModGlobal.getFullYear("95"))
        Assert.Null(ModGlobal.getFullYear("year"))
    End Sub

End Class
