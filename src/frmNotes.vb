' A Windows Forms screen for viewing and adding text notes attached to one reference of a given
' note type, read from and written to a web API through the TELTANOR REST client. On load it
' builds an in-memory table, binds the visible grid to it, and fills it from the API, merging
' consecutive API lines that share an odometer number into one multi-line note row. It also
' mirrors each row into a separate print grid used for grid output. While the user types, the note
' box text is rewrapped into lines of at most 60 characters and limited to 85 lines. Saving posts
' those wrapped lines as a new note and reloads the list; a dirty flag drives the unsaved-changes
' prompt on closing.
#Region "Namespaces"

Imports System.Data.SqlClient

Imports LorroZo.ConstantsAndStructures.TELTANOREnumerations
Imports LorroZo.TELTANORNetBase

#End Region

Public Class frmNotes

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Setting Mode runs its property setter before Load, so the mode is already known when the
    ''' status strips are built; an empty district or year is resolved later by the property
    ''' getters, not here.
    ''' </summary>
    Public Sub New(ByVal pMode As ConstantsAndStructures.TELTANOREnumerations.DATA_FORM_MODE, ByVal pType As String, ByVal pReference As String, ByVal pYear As String, ByVal pDistrict As String, ByVal pUser As String)

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Mode = Edit or View
        Mode = pMode
        'Note Type
        Type = pType
        'emp or acct pReference
        User = pUser
        ' References are left-padded with zeros to nine characters, e.g. "1234" becomes
        ' "000001234", and that padded value is used in the API route and on the status panel.
        Reference = pReference.PadLeft(9, "0")
        'set hatching type.
        HatchColor = Color.SkyBlue
        'Set Note District

        NoteDistrict = pDistrict

        'Set Note Year
        NoteYear = pYear

    End Sub

#End Region

#Region "Class Members"

    Private _HatchColor As Color
    Private _DontRevertDates As Boolean
    Private _SSManager As TELTANORNetBase.TELTANORStatusStripManager
    Private Shared _SearchSocket As TELTANORNetBase.TELTANORSocketProxy
    Private _tslEmployee As ToolStripStatusLabel
    Private _SelectedCommentLines As Integer
    ''' <summary>
    ''' Maximum number of wrapped note lines allowed in the note box; the remaining-lines label is
    ''' this minus the current wrapped line count.
    ''' </summary>
    Private _BlankLines As Integer = 85
    ''' <summary>
    ''' Snapshot of the note text taken on each key press, restored when a change would exceed the
    ''' line limit.
    ''' </summary>
    Private _HoldtxtNote As String

    'Flag to determine initial load
    Private _InitialLoad As Boolean
    'Array to hold notes and pad blank lines
    Private _strHoldArray() As String

#End Region

#Region "Properties"

    'set up caller program
    Private _callingProgram As String
    Private Property HatchColor() As Color
        Get
            Return _HatchColor
        End Get
        Set(ByVal value As Color)
            _HatchColor = value
        End Set
    End Property
    Private _Mode As ConstantsAndStructures.TELTANOREnumerations.DATA_FORM_MODE
    ''' <summary>
    ''' The setter also calls SetFormMode, so assigning Mode has effects beyond storing the value.
    ''' </summary>
    Private Property Mode() As ConstantsAndStructures.TELTANOREnumerations.DATA_FORM_MODE
        Get
            Return _Mode
        End Get
        Set(ByVal value As ConstantsAndStructures.TELTANOREnumerations.DATA_FORM_MODE)
            _Mode = value
            SetFormMode(value)
        End Set
    End Property

    Private _Type As String
    Private _Reference As String
    Private _User As String
    Private _NoteYear As String
    Private _NoteDist As String


    Private Property Type() As String
        Get
            Return _Type
        End Get
        Set(ByVal Value As String)
            _Type = Value
        End Set
    End Property

    Private Property User() As String
        Get
            Return _User
        End Get
        Set(ByVal Value As String)
            _User = Value
        End Set
    End Property

    Private Property Reference() As String
        Get
            Return _Reference
        End Get
        Set(ByVal Value As String)
            _Reference = Value
        End Set
    End Property

    ''' <summary>
    ''' A blank stored district falls back to the logged-on user's district; otherwise it is
    ''' zero-padded to two characters, so "5" reads as "05".
    ''' </summary>
    Private Property NoteDistrict() As String
        Get
            If _NoteDist.Trim() = "" Then
                Return TELTANORNetBase.TELTANORClass.UserDiNo
            Else
                Return _NoteDist.PadLeft(2, "0")
            End If

        End Get
        Set(ByVal Value As String)
            _NoteDist = Value
        End Set
    End Property

    ''' <summary>
    ''' Same rule as NoteDistrict: blank falls back to the user's year, otherwise "9" reads as "09".
    ''' </summary>
    Private Property NoteYear() As String
        Get
            If _NoteYear.Trim() = "" Then
                Return TELTANORNetBase.TELTANORClass.UserYear
            Else
                Return _NoteYear.PadLeft(2, "0")
            End If

        End Get
        Set(ByVal Value As String)
            _NoteYear = Value
        End Set
    End Property

#End Region

#Region "Control Procedures"

    Private _IsDirty As Boolean = False
    ''' <summary>
    ''' With unsaved changes the user can cancel (form stays open), answer Yes (save, and stay open
    ''' if the save failed), or answer No (close and discard). Settings are saved on every close
    ''' that is not cancelled.
    ''' </summary>
    Private Sub frmNotes_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        If _IsDirty Then
            Dim vbDR As DialogResult = MessageBox.Show("You have unsaved changes in this form. Do you want to save them before closing?", "Edit Notes", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            If vbDR = Windows.Forms.DialogResult.Cancel Then
                e.Cancel = True
                Return
            ElseIf vbDR = Windows.Forms.DialogResult.Yes Then
                ' SaveData records its outcome in _AddSuccessful, which is checked next to decide
                ' whether closing may continue.
                SaveData()

                If Not (_AddSuccessful) Then
                    e.Cancel = True
                    Return
                End If

            End If
        End If

        'Save Settings For Later
        SaveSettings()

    End Sub

    '-------------------------------------------------------------------------------
    ' This is where you set up/load defaults 
    '-------------------------------------------------------------------------------
    Private _intRecordCount As Int32 = -1
    ''' <summary>
    ''' Outcome of the last SaveData call; read by the close prompt and both save handlers.
    ''' </summary>
    Private _AddSuccessful As Boolean = False
    ''' <summary>
    ''' Set before a save or reload and cleared by SaveData and RetrieveNotes when they finish;
    ''' tsbSave_Click waits on it.
    ''' </summary>
    Private _IsProcessing As Boolean
    Private _booNoteAdded As Boolean
    ''' <summary>
    ''' Separate grid holding one row per note with type and reference columns; the grid output
    ''' handlers print this one rather than the visible grid.
    ''' </summary>
    Private grdPrintGrid As New GUI.Controls.TELTANORGridNET
    Private _NoteResults() As Databases.GLDSYS.D_NOTEPAD


    ''' <summary>
    ''' The order matters: the status strips need Mode and wire the panel painting, the table must
    ''' exist before the grid is bound to its view, and data is loaded only after the grid columns
    ''' are defined.
    ''' </summary>
    Private Sub frmNotes_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'if true then suppress multiple change events
        _InitialLoad = True
        _booNoteAdded = False

        'sets up both status strips
        setUpStatusStrips()

        SetupMenuIcons()
        SetupToolbar()
        ssStatus.BringToFront()

        'Load saved settings (position on screen, size, etc.)
        LoadSettings()
        BuildDatatables()
        FormatNoteGrids()
        LoadData()
        EnableDisableFields()

        grdNotes.FileSaveLocation = LorroZo.TELTANORNetBase.TELTANORGlobal.TELTANORPathDataQCCUser & "\temp\"
        grdPrintGrid.FileSaveLocation = grdNotes.FileSaveLocation

        ' From here on, edits to the note box count as changes.
        _InitialLoad = False
        Me.Enabled = True

    End Sub

#End Region

#Region "Grid Events"

    Private Sub tsbPrintGrid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbPrintGrid.Click
        ' The wait cursor doubles as a busy flag, so a second click while an output is running is
        ' ignored; every toolbar and menu handler below uses the same guard.
        If Me.Cursor = Cursors.WaitCursor Then
            Return
        End If
        Try

            Me.Cursor = Cursors.WaitCursor

            '  Grid Output goes here
            grdPrintGrid.OutputGrid()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Edit Notes", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub mnuPrintGrid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPrintGrid.Click
        If Me.Cursor = Cursors.WaitCursor Then
            Return
        End If
        Try

            Me.Cursor = Cursors.WaitCursor

            '  Grid Output goes here
            grdPrintGrid.OutputGrid()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Edit Notes", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Only the Date column is compared as real dates, ascending, e.g. 1/2 against 1/5 gives -1;
    ''' other columns, or cells that don't parse as dates, fall back to the grid's default
    ''' comparison because Handled stays False.
    ''' </summary>
    Private Sub grdNotes_SortCompare(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewSortCompareEventArgs) Handles grdNotes.SortCompare

        Dim entryDate1 As DateTime, entryDate2 As DateTime
        If e.Column.Index = 0 AndAlso IsDate(e.CellValue1) AndAlso IsDate(e.CellValue2) Then
            entryDate1 = CDate(e.CellValue1)
            entryDate2 = CDate(e.CellValue2)

            If entryDate1 = entryDate2 Then
                e.SortResult = 0
            ElseIf entryDate2 > entryDate1 Then
                e.SortResult = -1
            Else
                e.SortResult = 1
            End If

            e.Handled = True

        End If

    End Sub

#End Region

#Region "Textbox Events"

    ''' <summary>
    ''' Each change rewraps the whole text, then recomputes the remaining count; e.g. two typed
    ''' lines give 85 - 2 = 83 lines remaining, and the singular wording is used only when exactly
    ''' one remains.
    ''' </summary>
    Private Sub txtNote_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNote.TextChanged

        LoadCommentsIntoArray()

        ' An empty box still leaves one empty slot in the array, so it counts as one line here.
        If (_BlankLines - (UBound(_strHoldArray) + 1)) = 1 Then
            lblLinesRemaining.Text = (_BlankLines - (UBound(_strHoldArray) + 1)) & " line remaining."
        Else
            lblLinesRemaining.Text = (_BlankLines - (UBound(_strHoldArray) + 1)) & " lines remaining."
        End If

        If Not (_InitialLoad) Then
            If (_BlankLines - (UBound(_strHoldArray) + 1)) < 0 Then
                ' Putting back the last key-press snapshot raises TextChanged again, which rewraps
                ' the restored text and updates the label before the warning appears.
                txtNote.Text = _HoldtxtNote
                MessageBox.Show("You have exceeded the maximum available comment lines.", "Edit Notes", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                _IsDirty = True
            End If


        End If

    End Sub

    ''' <summary>
    ''' KeyPress fires before the character reaches the text, so this holds the text as it was
    ''' before the keystroke.
    ''' </summary>
    Private Sub txtNote_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNote.KeyPress
        _HoldtxtNote = txtNote.Text
    End Sub

#End Region

#Region "Save and Close Events"

    ''' <summary>
    ''' The form closes only if the save was confirmed; on failure it stays open with the status
    ''' message. Closing after a good save raises no prompt because SaveData cleared the dirty flag.
    ''' </summary>
    Private Sub tsbSaveAndReturn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbSaveAndReturn.Click, mnuSaveAndReturn.Click
        If Me.Cursor = Cursors.WaitCursor Then
            Return
        End If
        Try
            Me.Cursor = Cursors.WaitCursor

            SaveData()

            ' A failed save leaves the form open with the typed note still in the box.
            If (_AddSuccessful) Then
                Me.Close()
            End If

        Catch ex As Exception
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub tsbSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbSave.Click, mnuSave.Click
        If Me.Cursor = Cursors.WaitCursor Then
            Return
        End If
        Try

            ' SaveData clears _IsProcessing before it returns, so this loop normally ends at once.
            ' After a confirmed save LoadData clears the note box and refetches the list so the new
            ' note shows; on failure the typed note stays with the status message shown.
            _IsProcessing = True
            Me.Cursor = Cursors.WaitCursor
            SaveData()
            Do While _IsProcessing
                System.Windows.Forms.Application.DoEvents()
            Loop

            If (_AddSuccessful) Then
                LoadData()
            End If

        Catch ex As Exception
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub tsbPrintForm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbPrintForm.Click
        If Me.Cursor = Cursors.WaitCursor Then
            Return
        End If
        Try
            Me.Cursor = Cursors.WaitCursor
            PrintForm()
        Catch ex As Exception
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub mnuPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPrint.Click
        If Me.Cursor = Cursors.WaitCursor Then
            Return
        End If
        Try
            Me.Cursor = Cursors.WaitCursor
            PrintForm()
        Catch ex As Exception
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub tsmClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClose.Click
        If Me.Cursor = Cursors.WaitCursor Then
            Return
        End If
        Try
            Me.Cursor = Cursors.WaitCursor
            Me.Close()
        Catch ex As Exception
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub


    Private Sub tsbClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbClose.Click
        If Me.Cursor = Cursors.WaitCursor Then
            Return
        End If
        Try
            Me.Cursor = Cursors.WaitCursor
            Me.Close()
        Catch ex As Exception
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

#End Region

#Region "Helper Procedures"

    ''' <summary>
    ''' Clears both grids; any exception while clearing is ignored.
    ''' </summary>
    Private Sub ClearGrids()
        'Used to clear grids
        Try
            grdNotes.Rows.Clear()
            grdPrintGrid.Rows.Clear()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Columns are defined by hand (no auto-generation) and then bound to the table by
    ''' DataPropertyName, so each name here must match a column created in BuildDatatables; the Who
    ''' column shows the table's User column.
    ''' </summary>
    Private Sub FormatNoteGrids()

        With grdNotes

            .AutoGenerateColumns = False
            .Editable = True
            .ReadOnly = False
            .RowHeadersWidth = 25
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing

            Dim dateColumn As New GUI.Controls.TELTANORDateTimePicker2Column
            dateColumn.Name = "Date"
            .Columns.Add(dateColumn)
            .Columns("Date").HeaderText = "Date"
            .Columns("Date").Width = 80
            .Columns("Date").ReadOnly = True
            .Columns("Date").Visible = True
            .Columns("Date").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter


            .Columns.Add("Time", "Time")
            .Columns("Time").HeaderText = "Time"
            .Columns("Time").DefaultCellStyle.Format = "T"
            .Columns("Time").Width = 70
            .Columns("Time").ReadOnly = True
            .Columns("Time").Visible = True
            .Columns("Time").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter


            .Columns.Add("Who", "Who")
            .Columns("Who").HeaderText = "Who"
            .Columns("Who").Width = 70
            .Columns("Who").ReadOnly = True
            .Columns("Who").Visible = True
            .Columns("Who").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter


            .Columns.Add("Note", "Note")
            .Columns("Note").HeaderText = "Note"
            .Columns("Note").Width = 428
            .Columns("Note").ReadOnly = True
            .Columns("Note").Visible = True
            .Columns("Note").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

            ' The grid stays bound to this first view; later views from RetrieveNotes wrap the
            ' same table, so rows added to it still show here.
            .DataSource = _dvNotes

            .Columns("Date").DataPropertyName = "Date"
            .Columns("Time").DataPropertyName = "Time"
            .Columns("Who").DataPropertyName = "User"
            .Columns("Note").DataPropertyName = "NoteText"


        End With


        ' Setup for printing
        With grdPrintGrid
            ' Print grid columns are filled by index 0 to 6 in RetrieveNotes and LoadGrid, so the
            ' order Type, Ref, Date, Time, Who, Line, Note must be kept.
            .AllowUserToAddRows = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders

            .Columns.Add("Type", "Type")
            .Columns("Type").HeaderText = "Type"
            .Columns("Type").Width = 100
            .Columns("Type").ReadOnly = True
            .Columns("Type").Visible = True

            .Columns.Add("Ref", "Ref")
            .Columns("Ref").HeaderText = "Ref"
            .Columns("Ref").Width = 100
            .Columns("Ref").ReadOnly = True
            .Columns("Ref").Visible = True


            Dim dateColumn As New GUI.Controls.TELTANORDateTimePicker2Column
            dateColumn.Name = "Date"
            .Columns.Add(dateColumn)
            .Columns("Date").HeaderText = "Date"
            .Columns("Date").Width = 100
            .Columns("Date").ReadOnly = True
            .Columns("Date").Visible = True

            .Columns.Add("Time", "Time")
            .Columns("Time").HeaderText = "Time"
            .Columns("Time").DefaultCellStyle.Format = "T"
            .Columns("Time").Width = 100
            .Columns("Time").ReadOnly = True
            .Columns("Time").Visible = True


            .Columns.Add("Who", "Who")
            .Columns("Who").HeaderText = "Who"
            .Columns("Who").Width = 100
            .Columns("Who").ReadOnly = True
            .Columns("Who").Visible = True

            .Columns.Add("Line", "Line")
            .Columns("Line").HeaderText = "Line"
            .Columns("Line").Width = 50
            .Columns("Line").ReadOnly = True
            .Columns("Line").Visible = True

            .Columns.Add("Note", "Note")
            .Columns("Note").HeaderText = "Note"
            .Columns("Note").Width = 449
            .Columns("Note").ReadOnly = True
            .Columns("Note").Visible = True


        End With

    End Sub

    Private Sub ProcessDatabaseReturn(ByVal sender As Object, ByRef MH As TELTANORNetBase.TELTANORSocketProxy.MessageHeaderNET, ByVal strInfo As String, ByVal ServerReqStatus As TELTANORNetBase.TELTANORSocketProxy.ServerRequestStatus)

    End Sub

    Private Sub remDatabaseEventHandles()

    End Sub

    Private Sub HandleTimeout(ByVal sender As Object)

    End Sub

    Private Sub DisplayStatus(ByVal msg As String)

        tslStatus.Text = msg

    End Sub

    ''' <summary>
    ''' Rewraps txtNote into _strHoldArray, one entry per output line, which is both the line count
    ''' shown to the user and the list of lines SaveData sends. Characters are appended one at a
    ''' time; line feeds are dropped and a carriage return ends the line. Blank lines become empty
    ''' entries and so count toward the limit.
    ''' </summary>
    Private Sub LoadCommentsIntoArray()

        Dim strHoldComments As String = txtNote.Text
        Dim ArrayCount As Integer = 0
        Dim CommentCount As Integer
        Dim CommentString As String = ""
        Dim CommentLine As String = ""
        Dim LineLength As Integer = 0
        Dim WhereToBreak As Integer
        Dim strRemaining As String = ""
        Dim blnNewline As Boolean = False

        ' Starts over with a single empty slot each call, so the array never keeps lines from
        ' earlier text.
        ReDim _strHoldArray(0)
        _strHoldArray(0) = ""

        For CommentCount = 1 To Len(strHoldComments)

            CommentString = Mid(strHoldComments, CommentCount, 1)

            If CommentString = vbCr Then
                If (Len(strHoldComments) - CommentCount) > 1 Then
                    blnNewline = True
                End If
            ElseIf Not CommentString = Chr(10) Then
                CommentLine = CommentLine + CommentString
                LineLength = LineLength + 1
            End If

            strRemaining = ""

            ' When the line reaches 61 characters it is broken at the last space in it, or, if it
            ' has none, cut hard at 60 with the 61st character carried to the next line.
            If LineLength > 60 Then
                'Find first space before 60th character here.
                WhereToBreak = InStrRev(CommentLine, " ")

                If WhereToBreak = 0 Then
                    'Set first character of remaining string
                    strRemaining = Mid(CommentLine, 61, 1)
                    CommentLine = Mid(CommentLine, 1, 60)
                    blnNewline = True
                Else
                    ' The text after the space becomes the start of the next line; e.g. with the
                    ' last space at position 50, the stored line is characters 1 to 50 including
                    ' the space and characters 51 to 61 (11 of them) carry over with LineLength
                    ' 11.
                    strRemaining = Mid(CommentLine, WhereToBreak + 1, 61 - WhereToBreak)
                    CommentLine = Mid(CommentLine, 1, WhereToBreak)
                    blnNewline = True
                End If
            End If

            If blnNewline Then
                ReDim Preserve _strHoldArray(ArrayCount)
                _strHoldArray(ArrayCount) = CommentLine
                ArrayCount = ArrayCount + 1
                LineLength = 0
                blnNewline = False
                CommentLine = ""
            End If

            ' A carry-over that is only spaces is dropped instead of starting the next line.
            If Trim(strRemaining) <> "" Then
                CommentLine = strRemaining
                LineLength = Len(strRemaining)
            End If

        Next CommentCount


        ' Stores the unfinished last line, unless it is blank.
        If Trim(CommentLine) <> "" Then
            ReDim Preserve _strHoldArray(ArrayCount)
            _strHoldArray(ArrayCount) = CommentLine
            ArrayCount = ArrayCount + 1
        End If

    End Sub

    ''' <summary>
    ''' Clears the note box, refetches the notes through RetrieveNotes and resets the counter to the
    ''' full line limit; errors are swallowed and the return value is always Nothing.
    ''' </summary>
    Private Function LoadData() As String

        Try

            txtNote.Text = ""
            _IsProcessing = True
            RetrieveNotes()

            If _BlankLines = 1 Then
                lblLinesRemaining.Text = _BlankLines & " line remaining."
            Else
                lblLinesRemaining.Text = _BlankLines & " lines remaining."
            End If

            ' Must come after clearing txtNote, because that change fires TextChanged, which marks
            ' the form dirty once the initial load is over.
            _IsDirty = False

        Catch ex As Exception

        End Try

        Return Nothing

    End Function
    ''' <summary>
    ''' Turns _NoteResults into grid rows: non-blank text lines are joined with CR LF, and a blank
    ''' line closes the group as one row stamped with the date, time and user of that blank entry.
    ''' </summary>
    Private Sub LoadGrid()
        ClearGrids()

        If Not _NoteResults(0).NtglText = Nothing Then
            Dim intX As Integer = 0
            Dim intY As Integer = 0
            Dim intLines As Integer = 1
            Dim strText As String = ""


            For intX = 0 To UBound(_NoteResults)

                If Not _NoteResults(intX).NtglText.Trim() = "" Then
                    If strText.Trim() = "" Then
                        strText = _NoteResults(intX).NtglText.ToString()
                    Else
                        strText = strText + vbCrLf + _NoteResults(intX).NtglText.ToString()
                        intLines = intLines + 1
                    End If
                End If

                ' Row height grows 14 per extra line from a base of 22, e.g. a three-line note
                ' gets (3 - 1) * 14 + 22 = 50.
                If _NoteResults(intX).NtglText.Trim() = "" Then

                    With grdNotes
                        .RowHeight = ((intLines - 1) * 14) + 22
                        .AddRow()
                        .SetCellValue(0, intY, Format(_NoteResults(intX).NtglAuditDate, "d"))
                        ' The time is zero-padded to eight digits and its first four are shown as
                        ' hours and minutes, e.g. 14253000 gives "14:25".
                        Dim strTime As String = _NoteResults(intX).NtglAuditTime.ToString.PadLeft(8, "0")
                        .SetCellValue(1, intY, Mid(strTime, 1, 2) + ":" + Mid(strTime, 3, 2))
                        .SetCellValue(2, intY, _NoteResults(intX).NtglAuditId)
                        .SetCellValue(3, intY, strText)
                        intY = intY + 1
                        strText = ""
                        intLines = 1
                    End With

                End If

                ' A group still open at the last entry is written out too, stamped with that last
                ' entry's date and user.
                If Not strText.Trim() = "" AndAlso intX = UBound(_NoteResults) Then
                    With grdNotes
                        .RowHeight = ((intLines - 1) * 14) + 22
                        .AddRow()
                        .SetCellValue(0, intY, Format(_NoteResults(intX).NtglAuditDate, "d"))
                        Dim strTime As String = _NoteResults(intX).NtglAuditTime.ToString.PadLeft(8, "0")
                        .SetCellValue(1, intY, Mid(strTime, 1, 2) + ":" + Mid(strTime, 3, 2))
                        .SetCellValue(2, intY, _NoteResults(intX).NtglAuditId)
                        .SetCellValue(3, intY, strText)
                        intY = intY + 1
                        strText = ""
                        intLines = 1
                    End With

                End If

            Next

            If _NoteResults.Length > 1 Then
                grdPrintGrid.AddRow(UBound(_NoteResults))
            End If


            ' Unlike the visible grid, the print grid gets one row per stored line, with the
            ' sequence number in the Line column.
            For intX = 0 To UBound(_NoteResults)

                grdPrintGrid.SetCellValue(0, intX, Type)
                grdPrintGrid.SetCellValue(1, intX, Reference)
                grdPrintGrid.SetCellValue(2, intX, Format(_NoteResults(intX).NtglAuditDate, "d"))
                Dim strTime As String = _NoteResults(intX).NtglAuditTime.ToString.PadLeft(8, "0")
                grdPrintGrid.SetCellValue(3, intX, Mid(strTime, 1, 2) + ":" + Mid(strTime, 3, 2))
                grdPrintGrid.SetCellValue(4, intX, _NoteResults(intX).NtglAuditId)
                grdPrintGrid.SetCellValue(5, intX, _NoteResults(intX).NtglSeqNo)
                grdPrintGrid.SetCellValue(6, intX, _NoteResults(intX).NtglText)

            Next

        End If


    End Sub


    Private Sub EnableDisableFields()

        ' View mode makes the form read-only: saving and the note box are disabled.
        If Mode = DATA_FORM_MODE.View Then

            mnuSave.Enabled = False
            tsbSave.Enabled = False

            mnuSaveAndReturn.Enabled = False
            tsbSaveAndReturn.Enabled = False

            txtNote.Enabled = False

        Else

            mnuSave.Enabled = True
            tsbSave.Enabled = True

            mnuSaveAndReturn.Enabled = True
            tsbSaveAndReturn.Enabled = True

            txtNote.Enabled = True

        End If

    End Sub


    ''' <summary>
    ''' Paints the status message panel: fills it light blue, then draws type, district, year and
    ''' reference left to right, each vertically centred, starting 5 pixels in with 4 pixels between
    ''' labels. It also sets the window title on every paint.
    ''' </summary>
    Private Sub PaintMessagePanel(ByVal sender As Object, ByVal e As PaintEventArgs)

        Dim objSolidBrushBackColor As New SolidBrush(Color.LightBlue)
        Dim objSolidBrushForeColor As New SolidBrush(Color.Black)
        Dim panelRectangle As Rectangle


        'Build Notes String
        Dim str1 As String = ""
        Dim str2 As String = ""
        Dim str3 As String = ""
        Dim str4 As String = ""

        str1 = "Type: " & Me.Type
        str2 = "Dist: " & Me.NoteDistrict
        str3 = "Year: " & Me.NoteYear
        str4 = "Ref: " & Me.Reference

        With _tslEmployee

            panelRectangle = .ContentRectangle
            e.Graphics.FillRectangle(objSolidBrushBackColor, panelRectangle)

        End With

        Dim s1 As SizeF = e.Graphics.MeasureString(str1, _tslEmployee.Font)
        Dim s2 As SizeF = e.Graphics.MeasureString(str2, _tslEmployee.Font)
        Dim s3 As SizeF = e.Graphics.MeasureString(str3, _tslEmployee.Font)
        Dim s4 As SizeF = e.Graphics.MeasureString(str4, _tslEmployee.Font)

        Dim x As Single = 5.0F

        e.Graphics.DrawString(str1, _tslEmployee.Font, objSolidBrushForeColor, x, (panelRectangle.Height - s1.Height) / 2)
        x += s1.Width + 4.0F

        e.Graphics.DrawString(str2, _tslEmployee.Font, objSolidBrushForeColor, x, (panelRectangle.Height - s2.Height) / 2)
        x += s2.Width + 4.0F

        e.Graphics.DrawString(str3, _tslEmployee.Font, objSolidBrushForeColor, x, (panelRectangle.Height - s3.Height) / 2)
        x += s3.Width + 4.0F

        e.Graphics.DrawString(str4, _tslEmployee.Font, objSolidBrushForeColor, x, (panelRectangle.Height - s4.Height) / 2)

        Me.Text = "View Notes for " & Me.Type & " Transactions"
        objSolidBrushBackColor.Dispose()
        objSolidBrushForeColor.Dispose()

    End Sub

    ''' <summary>
    ''' The paint handler reads _tslEmployee, so it is attached only after the panel reference is
    ''' taken from the status strip manager.
    ''' </summary>
    Private Sub setUpStatusStrips()

        _SSManager = New TELTANORNetBase.TELTANORStatusStripManager(Me)
        _SSManager.SetUpStatusStrips(True, True, True, False, True, True, True, True, True, TELTANORStatusStripMode.Standard, Mode)
        _tslEmployee = _SSManager.MessagePanel
        AddHandler _tslEmployee.Paint, AddressOf Me.PaintMessagePanel

    End Sub

    Private Sub SetFormMode(ByVal formMode As TELTANOREnumerations.DATA_FORM_MODE)

    End Sub

    Private Sub SetupMenuIcons()

        Me.Icon = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoGLAPPLICATION24")
        'Menu Icons
        mnuSave.ToolTipText = "Save"
        mnuSave.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoDISJ24").ToBitmap
        mnuPrint.ToolTipText = "Print this Form"
        mnuPrint.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoPRINTSCREEN24").ToBitmap
        mnuClose.ToolTipText = "Close this Form"
        mnuClose.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoEXITS24").ToBitmap

        mnuPrintGrid.ToolTipText = "Grid Output"
        mnuPrintGrid.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoGRIDOUTPUT24").ToBitmap
        mnuSaveAndReturn.ToolTipText = "Save and Return"
        mnuSaveAndReturn.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoRETURN24").ToBitmap

    End Sub

    Private Sub SetupToolbar()

        tsbSave.ToolTipText = "Save [F9]"
        tsbSave.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoDISJ24").ToBitmap
        tsbClose.ToolTipText = "Close [F12]"
        tsbClose.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoEXITS24").ToBitmap

        tsbPrintForm.ToolTipText = "Print this Form [F11]"
        tsbPrintForm.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoPRINTSCREEN24").ToBitmap
        tsbPrintGrid.ToolTipText = "Grid Output [Shift + F11]"
        tsbPrintGrid.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoGRIDOUTPUT24").ToBitmap
        tsbSaveAndReturn.ToolTipText = "Save and Return [F2]"
        tsbSaveAndReturn.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoRETURN24").ToBitmap
    End Sub

    Private Sub PrintForm()

        TELTANORNetBase.TELTANORFormPrinter.PrintForm(Me, True, True)

    End Sub

    Private Sub SaveSettings()

        TELTANORNetBase.SaveCustomSettings.SaveFormSettings(Me, "")

        TELTANORNetBase.SaveCustomSettings.SaveGridSettings(grdNotes, True, True, True, "frmNotesGrid")

    End Sub
#End Region

#Region "Retrieval Procedure"

    ''' <summary>
    ''' The table the visible grid shows; its column names are shared by FormatNoteGrids and
    ''' RetrieveNotes.
    ''' </summary>
    Dim _dtNotes As New DataTable("_dtNotes")
    Dim _dvNotes As DataView

    ''' <summary>
    ''' Must run only once per form: adding a column name that already exists makes the DataTable
    ''' throw.
    ''' </summary>
    Private Function BuildDatatables() As String

        With _dtNotes

            'Add Columns
            .Columns.Add("Ref")
            .Columns.Add("Type")
            .Columns.Add("Date", System.Type.GetType("System.DateTime"))
            .Columns.Add("Time", System.Type.GetType("System.DateTime"))
            .Columns.Add("User")
            .Columns.Add("Odometer")
            .Columns.Add("NoteText")


        End With

        _dvNotes = New DataView(_dtNotes)
        Return ""

    End Function

    ''' <summary>
    ''' Restores the saved window position and size, with the two numbers passed to the settings
    ''' loader.
    ''' </summary>
    Private Sub LoadSettings()

        TELTANORNetBase.SaveCustomSettings.LoadFormSettings(Me, 667, 678, "")

    End Sub

    ''' <summary>
    ''' Fetches every stored line for the logon district, type and reference, then rebuilds the
    ''' table and the print grid. Consecutive records sharing an OdoNo form one note, e.g. OdoNo 7,
    ''' 7, 8 yields two rows, the first holding two lines joined by CR LF. The returned string is
    ''' always empty.
    ''' </summary>
    Private Function RetrieveNotes() As String
        Dim strQuery As String = String.Empty

        ' Both outputs are emptied first, so an empty or failed fetch leaves empty grids.
        grdPrintGrid.ClearGrid()
        _dtNotes.Rows.Clear()

        Dim statusString = ""

        Dim ReturnedNotes As List(Of TELTANORNetRestClients.DTO.HRSPay.Hrrq.HRRQHrTextRequestsDto) = Nothing

        Dim success = (New TELTANORNetRestClients.WebApiSyncCalls(Of TELTANORNetRestClients.DTO.HRSPay.Hrrq.HRRQHrTextRequestsDto)).GetListOfRecords(
                String.Format("/HrrqHRText/{0}/{1}/{2}", GlobalAPICalls.GetLogonDistrict, Type, Reference),
                ReturnedNotes, statusString)

        If success Then
            If ReturnedNotes.Count <= 0 Then
                DisplayStatus("No matching records found")
            End If
        Else
            DisplayStatus(statusString)

        End If

        ' After an empty or failed fetch nothing is added; the busy flag still has to be cleared
        ' so that a waiting caller returns.
        If ReturnedNotes Is Nothing OrElse ReturnedNotes.Count = 0 Then
            _IsProcessing = False
            Return strQuery
        End If

        Dim dRow As DataRow = Nothing
        Dim holdOdoNo As Decimal? = Nothing
        For Each result In ReturnedNotes

            ' The first record opens the first row; when the OdoNo changes, the current row is
            ' stored and a new one is opened.
            If holdOdoNo Is Nothing Then
                holdOdoNo = result.OdoNo
                dRow = _dtNotes.NewRow()
            ElseIf holdOdoNo <> result.OdoNo Then
                Try
                    _dtNotes.Rows.Add(dRow)
                    With grdPrintGrid
                        .AddRow()
                        .Item(0, .RowCount - 1).Value = dRow("Type").ToString
                        .Item(1, .RowCount - 1).Value = dRow("Ref").ToString
                        ' The print grid gets formatted strings rather than DateTime values. A row
                        ' with no date or time gets a blank one.
                        .Item(2, .RowCount - 1).Value = If(IsDBNull(dRow("Date")), "", CDate(dRow("Date").ToString).ToString("MM/dd/yyyy"))
                        .Item(3, .RowCount - 1).Value = If(IsDBNull(dRow("Time")), "", CDate(dRow("Time").ToString).ToString("T"))
                        .Item(4, .RowCount - 1).Value = dRow("User").ToString
                        .Item(5, .RowCount - 1).Value = CInt(dRow("Odometer").ToString)
                        .Item(6, .RowCount - 1).Value = dRow("NoteText").ToString

                    End With
                Catch ex As Exception
                End Try
                holdOdoNo = result.OdoNo
                dRow = _dtNotes.NewRow()
            End If

            ' Every record overwrites the row's header fields, so a row keeps the values of the
            ' last record in its group, except that a missing date or time leaves the earlier
            ' value.
            Try
                dRow("Ref") = result.KeyValue
                dRow("Type") = result.KeyType
                If result.AuditDate.HasValue Then
                    dRow("Date") = result.AuditDate
                End If
                If result.AuditTime.HasValue Then
                    dRow("Time") = result.AuditTime
                End If
                dRow("User") = result.AuditId
                dRow("Odometer") = result.OdoNo
                If dRow("NoteText").ToString = "" Then
                    dRow("NoteText") = result.Text
                Else
                    dRow("NoteText") = dRow("NoteText").ToString + vbCrLf + result.Text
                End If
            Catch ex As Exception
            End Try

        Next
        ' The loop stores a row only when the OdoNo changes, so the last open row is added here.
        Try
            _dtNotes.Rows.Add(dRow)
            With grdPrintGrid
                .AddRow()
                .Item(0, .RowCount - 1).Value = dRow("Type").ToString
                .Item(1, .RowCount - 1).Value = dRow("Ref").ToString
                .Item(2, .RowCount - 1).Value = If(IsDBNull(dRow("Date")), "", CDate(dRow("Date").ToString).ToString("MM/dd/yyyy"))
                .Item(3, .RowCount - 1).Value = If(IsDBNull(dRow("Time")), "", CDate(dRow("Time").ToString).ToString("T"))
                .Item(4, .RowCount - 1).Value = dRow("User").ToString
                .Item(5, .RowCount - 1).Value = CInt(dRow("Odometer").ToString)
                .Item(6, .RowCount - 1).Value = dRow("NoteText").ToString

            End With
        Catch ex As Exception
        End Try
        ' A new view is made over the refreshed table, and both grids are repainted to show the
        ' new rows.
        _dtNotes.AcceptChanges()
        _dvNotes = New DataView(_dtNotes)
        grdNotes.Invalidate()
        grdPrintGrid.Invalidate()
        _IsProcessing = False
        Return strQuery
    End Function

#End Region

#Region "Save Procedure"

    ''' <summary>
    ''' Posts the wrapped lines in _strHoldArray as one new note for the logon district, type and
    ''' reference, then records the outcome in _AddSuccessful, clears _IsProcessing and, on success,
    ''' the dirty flag.
    ''' </summary>
    Protected Friend Function SaveData() As Boolean
        Dim bolAddSuccessful As Boolean = False

        'build QSSNET API dto
        Dim dto As New TELTANORNetRestClients.DTO.HRSPay.Hrrq.HRRQHrTextForCreationDto

        ' Each wrapped line becomes one entry in the request's Text list, in the same order as in
        ' the note box.
        Try
            With dto
                .Text = New List(Of String)
                For i As Integer = 0 To UBound(_strHoldArray)
                    .Text.Add(_strHoldArray(i))
                Next
            End With

        Catch ex As Exception
        End Try


        Dim statusString = ""
        Dim ReturnedText As String = Nothing

        Dim success = (New TELTANORNetRestClients.WebApiSyncCalls(Of String)).AddSingleRecord(Of TELTANORNetRestClients.DTO.HRSPay.Hrrq.HRRQHrTextForCreationDto)(
              String.Format("/HrrqHRText/{0}/{1}/{2}", GlobalAPICalls.GetLogonDistrict, Type, Reference), ReturnedText, statusString, dto)

        If success Then
            ' A save counts as done only when the call succeeds and the returned text is not
            ' empty; otherwise a status message is shown and the note stays unsaved.
            If ReturnedText.Count > 0 Then
                'Show success message
                DisplayStatus("Note added")
                bolAddSuccessful = True
            Else
                DisplayStatus("No matching records found")
            End If
        Else
            DisplayStatus(statusString)
        End If


        ' Cleared on every path so the wait loop in tsbSave_Click ends.
        _IsProcessing = False

        _AddSuccessful = bolAddSuccessful
        If bolAddSuccessful Then _IsDirty = False

        Return bolAddSuccessful

    End Function

#End Region

End Class
