Imports System.IO
Imports System.Reflection
Imports LorroZo.ConstantsAndStructures
Imports TELTANORNetRestClients
Imports TELTANORNetRestClients.DTO.HRSPay.Hrrq

''' <summary>Edit Notes: the jobs of frmNotes.</summary>
Public Class NotesTests
    Inherits FormTests

    ''' <summary>
    ''' Each test gets a fresh key from NewKey, so notes saved by one test never show up in another
    ''' test's grid or saved lines.
    ''' </summary>
    Private ReadOnly _Reference As String = NewKey()

    ''' <summary>
    ''' Stores one note straight through the Web API, with each argument saved as one line of that
    ''' note, so the grid has existing notes before the form opens.
    ''' </summary>
    Private Sub AddNote(ParamArray lines() As String)
        Dim reply As String = Nothing
        ' The reference is zero-padded to nine characters, so a hypothetical key "K3-1234" becomes
        ' "00K3-1234"; this is the same padded form that appears in the grid output.
        Dim route = "/HrrqHRText/01/HR/" & _Reference.PadLeft(9, "0"c)
        Assert.True((New WebApiSyncCalls(Of String)).AddSingleRecord(Of HRRQHrTextForCreationDto)(route, reply, "", New HRRQHrTextForCreationDto With {.Text = lines.ToList}))
    End Sub

    ''' <summary>
    ''' Reads back every stored line for the reference, one entry per line rather than per note, so
    ''' a wrapped note gives several entries.
    ''' </summary>
    Private Function SavedLines() As List(Of String)
        Dim lines As List(Of HRRQHrTextRequestsDto) = Nothing
        Assert.True(New WebApiSyncCalls(Of HRRQHrTextRequestsDto)().GetListOfRecords("/HrrqHRText/01/HR/" & _Reference.PadLeft(9, "0"c), lines, ""))
        Return lines.Select(Function(l) l.Text).ToList
    End Function

    ''' <summary>
    ''' Opens the form for type "HR" under this test's reference as user EXAMPLE, then pumps events
    ''' so that loading and filling the grid finish before anything is checked.
    ''' </summary>
    Private Function Open(Optional ByVal mode As TELTANOREnumerations.DATA_FORM_MODE = TELTANOREnumerations.DATA_FORM_MODE.Edit) As frmNotes
        Dim form As New frmNotes(mode, "HR", _Reference, "25", "01", "EXAMPLE")
        form.Show()
        Pump()
        Return form
    End Function

    ''' <summary>
    ''' Each note is one grid row: its stored lines are joined with CRLF, and the Who column shows
    ''' the user who saved it.
    ''' </summary>
    <Fact>
    Public Sub ShowsOneRowPerNoteWithItsLinesJoined()
        AddNote("first line", "second line")
        AddNote("another note")

        Dim grd = Grid(Open(), "grdNotes")
        Assert.Equal({"first line" & vbCrLf & "second line", "another note"}, Cells(grd, "Note"))
        Assert.Equal({"EXAMPLE", "EXAMPLE"}, Cells(grd, "Who"))
    End Sub

    ''' <summary>
    ''' The limit is 85 lines of 60 characters. 130 characters need three lines (60 + 60 + 10),
    ''' leaving 82. "a", "b" and a trailing CRLF count as two lines, leaving 83. 84 lines leave one,
    ''' and the label then uses the singular "line".
    ''' </summary>
    <Fact>
    Public Sub TypingCountsTheSixtyCharacterLinesRemaining()
        Dim form = Open()
        Assert.Equal("85 lines remaining.", form.lblLinesRemaining.Text)

        form.txtNote.Text = New String("x"c, 130)
        Assert.Equal("82 lines remaining.", form.lblLinesRemaining.Text)
        form.txtNote.Text = "a" & vbCrLf & "b" & vbCrLf
        Assert.Equal("83 lines remaining.", form.lblLinesRemaining.Text)
        form.txtNote.Text = String.Join(vbCrLf, Enumerable.Repeat("line", 84))
        Assert.Equal("1 line remaining.", form.lblLinesRemaining.Text)
    End Sub

    ''' <summary>
    ''' Sets "kept", then raises the protected OnKeyPress through reflection as if a key were typed.
    ''' A later text of 86 lines must bring "kept" back.
    ''' </summary>
    <Fact>
    Public Sub MoreThanEightyFiveLinesAreRefusedAndTheLastTextComesBack()
        Dim form = Open()
        form.txtNote.Text = "kept"
        GetType(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form.txtNote, {New KeyPressEventArgs("x"c)})
        Dim message As String = Nothing

        ' The answer is queued before the change because the message box blocks until it is
        ' clicked; it presses OK and captures the message text.
        Expect(AnswerMessage("OK", Sub(caption, text) message = text))
        form.txtNote.Text = String.Join(vbCrLf, Enumerable.Repeat("line", 86))
        ' The watcher answers a dialog only on the second 100 ms tick that sees it, so this wait
        ' covers opening, answering and restoring the text.
        Pump(500)
        Assert.Equal("You have exceeded the maximum available comment lines.", message)
        Assert.Equal("kept", form.txtNote.Text)
        ' Exactly 85 lines is still accepted and leaves zero.
        form.txtNote.Text = String.Join(vbCrLf, Enumerable.Repeat("line", 85))
        Assert.Equal("0 lines remaining.", form.lblLinesRemaining.Text)
    End Sub

    ''' <summary>
    ''' Wrapping breaks at word boundaries: "...ten o'clock " is 59 characters with its trailing
    ''' space kept, and adding "in" would make 61, so "in room 4B" starts the second line.
    ''' </summary>
    <Fact>
    Public Sub SaveWrapsTheNoteIntoLinesAndTheListShowsIt()
        Dim form = Open()
        Dim words = "The budget review meeting moved to Thursday at ten o'clock in room 4B"

        form.txtNote.Text = words
        ' Pointing the client at an address under "/closed" makes the first save fail, and the
        ' typed text must survive that failure.
        Globals.GlobalAPICalls.SetBaseUrl(TELTANORNetBase.TELTANORClass.WEBAPIURL & "/closed", "EXAMPLE")
        form.tsbSave.PerformClick()
        Assert.Equal(words, form.txtNote.Text)
        ' Logging in again restores the working address before the second save.
        LogIn()
        form.tsbSave.PerformClick()
        Assert.Equal({"The budget review meeting moved to Thursday at ten o'clock ", "in room 4B"}, SavedLines())
        Assert.Equal("Note added", form.tslStatus.Text)
        Assert.Equal("", form.txtNote.Text)
        Assert.Equal({"The budget review meeting moved to Thursday at ten o'clock " & vbCrLf & "in room 4B"}, Cells(Grid(form, "grdNotes"), "Note"))
    End Sub

    ''' <summary>
    ''' After Save and Return, the form counts as closed whether it is disposed or only hidden.
    ''' </summary>
    <Fact>
    Public Sub SaveAndReturnSavesAndCloses()
        Dim form = Open()
        form.txtNote.Text = "returned"

        form.tsbSaveAndReturn.PerformClick()
        Pump()
        Assert.True(form.IsDisposed OrElse Not form.Visible)
        Assert.Equal({"returned"}, SavedLines())
    End Sub

    ''' <summary>
    ''' Cancel leaves the form open. No closes it without saving, so nothing is stored under the
    ''' reference.
    ''' </summary>
    <Fact>
    Public Sub ClosingWithUnsavedChangesAsksFirst()
        Dim form = Open()
        form.txtNote.Text = "not saved"
        Dim question As String = Nothing

        Expect(AnswerMessage("Cancel", Sub(caption, text) question = text))
        form.tsbClose.PerformClick()
        Assert.Equal("You have unsaved changes in this form. Do you want to save them before closing?", question)
        Assert.True(form.Visible)
        Expect(AnswerMessage("No"))
        form.tsbClose.PerformClick()
        Pump()
        Assert.True(form.IsDisposed OrElse Not form.Visible)
        Assert.Empty(SavedLines())
    End Sub

    ''' <summary>
    ''' In view mode, existing notes still load, but the note box and both save buttons are
    ''' disabled.
    ''' </summary>
    <Fact>
    Public Sub ViewModeIsReadOnly()
        AddNote("read me")
        Dim form = Open(TELTANOREnumerations.DATA_FORM_MODE.View)

        Assert.Equal({"read me"}, Cells(Grid(form, "grdNotes"), "Note"))
        Assert.False(form.txtNote.Enabled)
        Assert.False(form.tsbSave.Enabled)
        Assert.False(form.tsbSaveAndReturn.Enabled)
    End Sub

    ''' <summary>
    ''' The file list is taken before the click, so Except(before).Single must find exactly one new
    ''' CSV. The rows are quoted: header first, then type, padded reference, and the joined lines in
    ''' a single quoted field.
    ''' </summary>
    <Fact>
    Public Sub GridOutputWritesTheNotesAndPrintFormShowsThePreview()
        AddNote("output line one", "output line two")
        Dim form = Open()
        Dim before = Directory.GetFiles(Path.Combine(DataFolder, "temp"), "GridOutput_*.csv")

        form.tsbPrintGrid.PerformClick()
        Dim written = File.ReadAllText(Directory.GetFiles(Path.Combine(DataFolder, "temp"), "GridOutput_*.csv").Except(before).Single)
        Assert.StartsWith("""Type"",""Ref"",""Date"",""Time"",""Who"",""Line"",""Note""" & vbCrLf & """HR"",""" & _Reference.PadLeft(9, "0"c) & """,", written)
        Assert.EndsWith(",""EXAMPLE"",""1"",""output line one" & vbCrLf & "output line two""" & vbCrLf, written)
        ' The preview is closed by its answer; an empty queue afterwards shows that the preview
        ' dialog did open.
        Dim unused = Expect(Answer(Of PrintPreviewDialog)(Sub(f) f.Close()))
        form.tsbPrintForm.PerformClick()
        Assert.Empty(unused)
    End Sub

End Class
