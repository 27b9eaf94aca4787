Imports System.IO
Imports System.IO.DirectoryInfo
Imports LorroZo.GUI
Imports LorroZo.TELTANORNetBase
Imports LorroZo.ConstantsAndStructures
Imports TELTANORNetRestClients
Imports TELTANORNetRestClients.UserSecs

Public Class frmAttachments

    Friend WithEvents pdfReader As New QSSPDFReader
    ''' <summary>
    ''' Win32 ShellExecuteA, used by DisplaySelectedFile to open a downloaded non-URL file with its
    ''' associated program; a return value of 32 or less means the open failed.
    ''' </summary>
    Declare Function ShellExecuteA Lib "shell32.dll" (ByVal hWnd As IntPtr, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As IntPtr
    Private _SSManager As LorroZo.TELTANORNetBase.TELTANORStatusStripManager
    Private _InitialLoad As Boolean = False
    Private _Mode As TELTANOREnumerations.DATA_FORM_MODE

    Private Shared mySocket As TELTANORNetBase.TELTANORSocketProxy
    Private Shared numOfReturns As Integer
    Private Shared prevPercent As Integer
    Private Shared FirstReturn As Boolean = False
    ''' <summary>
    ''' holdDBError and hadDBError are reset at the start of DeleteFile, which returns the negation
    ''' of hadDBError.
    ''' </summary>
    Private Shared holdDBError As String = ""
    Private Shared hadDBError As Boolean = False
    Dim _frmProgress As New frmProgress
    Dim _District As String = ""
    Dim _DistrictName As String = ""
    Dim _Year As String = ""

    ''' <summary>
    ''' Document type/reference pairs passed in by the caller; GetAttachmentData walks the filtered
    ''' copy in _attchparmsvalid, sending one list request per entry.
    ''' </summary>
    Private _attchparms As List(Of AttachmemtParms)
    ''' <summary>
    ''' Types offered for upload; defaults to _attchparms when the caller passes none, and is
    ''' filtered into _addattchparmsvalid.
    ''' </summary>
    Private _addattchparms As List(Of AttachmemtParms)
    Private _attchparmsvalid As New List(Of AttachmemtParms)
    ''' <summary>
    ''' Nothing here means the user may upload nothing, and EnableDisableFields then disables
    ''' upload, delete, description and URL changes.
    ''' </summary>
    Private _addattchparmsvalid As New List(Of AttachmemtParms)
    ''' <summary>
    ''' Upload size applied to a type that has no type-specific size row; set from the ATTCHFS row
    ''' or 9999 when that row is missing.
    ''' </summary>
    Private _defaultFileSize As Integer

    Private _DocType() As String = Nothing
    Private _AddDocTypes As List(Of String)
    Private _ValidDocTypes As List(Of String)
    Private _ValidAddDocSize As List(Of Integer)
    Private _ValidAddDocTypes As List(Of String)
    Private _AddDocKey As String = Nothing
    Private _DocAPP As String = ""
    Private _DocKey() As String = Nothing
    Private _User As String = ""
    Private _HasFiles As Boolean = False
    Private _FileRecieved As Boolean = False
    ''' <summary>
    ''' Carries the document types that returned at least one attachment on the last load, so the
    ''' calling screen can mark them.
    ''' </summary>
    Public Event RecordsChanged(DocTypesWAttachments As List(Of String))
    ''' <summary>
    ''' Rebuilt from scratch by every GetAttachmentData call and passed out through RecordsChanged.
    ''' </summary>
    Dim _DocTypesWAttachments As New List(Of String)
    Friend UseQSSPDFReader As Boolean
    ''' <summary>
    ''' The user's security rows, read once in the main constructor; never Nothing after it, because
    ''' a missing result becomes an empty list.
    ''' </summary>
    Private _holdUsersecs As List(Of TELTANORNetRestClients.DTO.SysCtl.UserSecs.UserSecDto)
    Dim holdusersecdto As TELTANORNetRestClients.DTO.SysCtl.UserSecs.UserSecDto
    ''' <summary>
    ''' Backs grdMain; its columns are created by BuildDataTables during Load, rows come from
    ''' AddAttachmentToDataset, and AttachmentsExist reads its row count.
    ''' </summary>
    Dim dtAttachments As New DataTable("dtAttachments")



    ''' <summary>
    ''' Sets up the form without any security lookup: the viewable list stays empty, so
    ''' GetAttachmentData sends no requests and the grid stays empty.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        InitializeComponent()
        Icon = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoGLAPPLICATION24")
        SetupIcons()
        FormatMainGrid()

    End Sub

    ''' <summary>
    ''' Main constructor: copies the context values, then reads the user's security rows and builds
    ''' the viewable and uploadable type lists that drive loading and button state.
    ''' </summary>
    Public Sub New(ByVal userid As String, ByVal intDiNo As Integer,
                   ByVal strDistrictName As String, intYear As Integer,
                   attchparms As List(Of AttachmemtParms), strholdDocAPP As String,
                   Optional ByVal addattchparms As List(Of AttachmemtParms) = Nothing)

        MyBase.New()
        _DistrictName = strDistrictName
        _District = CStr(intDiNo)
        _Year = CStr(intYear)
        _attchparms = attchparms
        _addattchparms = addattchparms
        ' With no separate upload list, the same types are checked for upload rights as for
        ' viewing.
        If _addattchparms Is Nothing Then
            _addattchparms = _attchparms
        End If

        _DocAPP = strholdDocAPP
        _User = userid

        InitializeComponent()
        ' Sets the REST base URL before the security query below, which is the first web call this
        ' form makes.
        GlobalAPICalls.InitializeRestClientBaseUrl()
        Icon = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoGLAPPLICATION24")
        SetupIcons()

        ' The query is keyed by the logged-in server user and district, not by the userid
        ' argument, which is kept in _User for the list and upload requests.
        Dim userrequest As New TELTANORNetRestClients.DTO.SysCtl.UserSecs.UserSecRequestParmsDto
        userrequest.DiNo = CType(TELTANORNetBase.TELTANORClass.UserDiNo, Integer)
        userrequest.UserSecId = TELTANORNetBase.TELTANORClass.ServerUserName
        Dim strError As String = ""
        Dim lstresults As List(Of DTO.SysCtl.UserSecs.UserSecDto) = Nothing
        Dim webSyncCallsUserSec As New WebApiSyncCalls(Of DTO.SysCtl.UserSecs.UserSecDto)
        webSyncCallsUserSec.GetListFromQuery("/UserSecs/ReadSecurity", lstresults, strError, userrequest)
        ' A failed or empty query leaves lstresults Nothing; substituting an empty list keeps the
        ' Find calls below from failing and makes every type lookup miss.
        _holdUsersecs = If(lstresults, New List(Of DTO.SysCtl.UserSecs.UserSecDto))

        holdusersecdto = _holdUsersecs.Find(Function(c) c.UserSecId = "ATCHSU")
        ' The parameter string is padded to 60 characters before parsing; without the ATCHSU row
        ' usersecAtchSU keeps its initial state.
        If holdusersecdto IsNot Nothing Then usersecAtchSU.SetUsersec(holdusersecdto.UserSecParm.PadRight(60, " "))

        ' _SU has to be set here, before Load runs FormatMainGrid, because it decides whether the
        ' Deleted column is shown.
        _SU = usersecAtchSU.CanSeeDeletedAttachments

        Dim strholdusersec As String = "ATTCHFS"
        Dim fsatt As New TELTANORNetRestClients.UserSecs.ATTFSXX
        holdusersecdto = _holdUsersecs.Find(Function(c) c.UserSecId = strholdusersec)
        ' ATTCHFS sets the default upload size for every type; when the row is missing, 9999 is
        ' used as the default.
        If holdusersecdto Is Nothing Then
            _defaultFileSize = 9999
        Else
            fsatt.SetUsersec(holdusersecdto.UserSecParm)
            _defaultFileSize = fsatt.MaxSize
        End If

        Dim att As New TELTANORNetRestClients.UserSecs.ATTCHXX
        ' A type becomes viewable only if the row "ATTCH" & DocType exists and is not Disabled.
        ' For example, DocType "INV" looks up "ATTCHINV"; with no such row the type is silently
        ' left out and never queried.
        If _attchparms IsNot Nothing Then
            For Each attparam In _attchparms
                strholdusersec = "ATTCH" & attparam.DocType
                holdusersecdto = _holdUsersecs.Find(Function(c) c.UserSecId = strholdusersec)
                If holdusersecdto IsNot Nothing Then
                    att = New TELTANORNetRestClients.UserSecs.ATTCHXX
                    att.SetUsersec(holdusersecdto.UserSecParm)
                    If Not att.Disabled Then
                        _attchparmsvalid.Add(attparam)

                    End If
                End If
            Next
        End If

        ' A type becomes uploadable only if its "ATTCH" row grants FullAccess; its DocSize then
        ' comes from the "ATTFS" & DocType row, or _defaultFileSize when that row is missing.
        If _addattchparms IsNot Nothing Then
            For Each attparam In _addattchparms
                strholdusersec = "ATTCH" & attparam.DocType

                holdusersecdto = _holdUsersecs.Find(Function(c) c.UserSecId = strholdusersec)
                If holdusersecdto IsNot Nothing Then
                    att = New TELTANORNetRestClients.UserSecs.ATTCHXX
                    att.SetUsersec(holdusersecdto.UserSecParm)
                    If att.FullAccess Then
                        strholdusersec = "ATTFS" & attparam.DocType
                        holdusersecdto = _holdUsersecs.Find(Function(c) c.UserSecId = strholdusersec)
                        If holdusersecdto IsNot Nothing Then
                            fsatt = New TELTANORNetRestClients.UserSecs.ATTFSXX
                            fsatt.SetUsersec(holdusersecdto.UserSecParm)
                            attparam.DocSize = fsatt.MaxSize
                        Else
                            attparam.DocSize = _defaultFileSize
                        End If
                        _addattchparmsvalid.Add(attparam)

                    End If
                End If
            Next
        End If
        ' An empty upload list is turned into Nothing because EnableDisableFields and the upload
        ' buttons test for Nothing, not for Count = 0.
        If _addattchparmsvalid.Count = 0 Then _addattchparmsvalid = Nothing

    End Sub

    ''' <summary>
    ''' Constructor for callers that have already resolved security: both lists are used unfiltered,
    ''' no security query is made, and _SU comes straight from boopassedsec.
    ''' </summary>
    Public Sub New(ByVal userid As String, ByVal intDiNo As Integer,
                   ByVal strDistrictName As String, intYear As Integer,
                   attchparms As List(Of AttachmemtParms), strholdDocAPP As String,
                   ByVal booSUFlag As Boolean, boopassedsec As Boolean,
                   addattchparms As List(Of AttachmemtParms))

        MyBase.New()
        _DistrictName = strDistrictName
        _District = CStr(intDiNo)
        _Year = CStr(intYear)
        _attchparms = attchparms
        _attchparmsvalid = _attchparms
        _addattchparms = addattchparms
        ' Upload buttons follow _addattchparmsvalid, which takes the caller's add list as given;
        ' passing Nothing here disables all upload and edit actions.
        _addattchparmsvalid = _addattchparms
        _addattchparms = _attchparms
        _DocAPP = strholdDocAPP
        _User = userid
        _SU = boopassedsec

        InitializeComponent()
        GlobalAPICalls.InitializeRestClientBaseUrl()
        Icon = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoGLAPPLICATION24")
        SetupIcons()

        Exit Sub
    End Sub

    ''' <summary>
    ''' Persists the form and grid layout under the "frmAttachmentsGrid" key that FormatMainGrid
    ''' reads back through LoadGridSettings.
    ''' </summary>
    Private Sub frmAttachments_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyClass.FormClosing
        SaveFormSettings(Me, "")
        SaveGridSettings(grdMain, True, True, True, "frmAttachmentsGrid")
        QSSXDSProxy.UpdateSettings()
    End Sub

    ''' <summary>
    ''' Counts every loaded row, so for _SU users rows flagged as deleted also count as existing
    ''' attachments.
    ''' </summary>
    Public ReadOnly Property AttachmentsExist() As Boolean
        Get
            If dtAttachments.Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' The setter refreshes the status strip; _SSManager is created only in Load, so before that
    ''' the call fails and the exception is swallowed on purpose.
    ''' </summary>
    Public Property Mode() As TELTANOREnumerations.DATA_FORM_MODE
        Get
            Mode = _Mode
        End Get
        Set(ByVal Value As TELTANOREnumerations.DATA_FORM_MODE)
            _Mode = Value
            Try
                _SSManager.SetUpStatusStrips(True, True, True, True, False, True, True, True, True, TELTANOREnumerations.TELTANORStatusStripMode.None, Mode)
            Catch ex As Exception
            End Try

            ' Button state is recomputed right away unless _InitialLoad is True.
            If _InitialLoad = False Then
                EnableDisableFields()
            End If
        End Set
    End Property

    Public ReadOnly Property HasFiles As Boolean
        Get
            Return _HasFiles
        End Get
    End Property

    ''' <summary>
    ''' The order matters: grid columns first, then the table columns they bind to by
    ''' DataPropertyName, then binding, then the data load, and button state last because it reads
    ''' the loaded rows.
    ''' </summary>
    Private Sub frmAttachments_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        FormatMainGrid()
        BuildDataTables()
        setupFormCaption()
        _SSManager = New LorroZo.TELTANORNetBase.TELTANORStatusStripManager(Me)
        _SSManager.SetUpStatusStrips(True, True, True, True, False, True, True, True, True, TELTANOREnumerations.TELTANORStatusStripMode.None, Mode)
        ' Same temp folder that DisplaySelectedFile writes downloads into.
        grdMain.FileSaveLocation = TELTANORGlobal.TELTANORPathDataQCCUser & "\temp\"
        BindDataToGrid()
        LoadFormSettings(Me, 1023, 409, "")
        GetAttachmentData()
        EnableDisableFields()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' The wait-cursor check blocks a second click while the dialog is being opened; columns 1 and
    ''' 4 are Doc ID and Description in the order FormatMainGrid adds them.
    ''' </summary>
    Private Sub tsbChangeDesc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbChangeDesc.Click, mnuChangeDesc.Click
        If Me.Cursor = Cursors.WaitCursor Then Exit Sub
        Try
            Me.Cursor = Cursors.WaitCursor

            Dim oidesc As New frmUploadChgDesc(grdMain.GetCellValue(1, grdMain.GetCurrentRow).ToString, grdMain.GetCellValue(4, grdMain.GetCurrentRow).ToString, _DistrictName)
            ' A changed description is written straight into the current grid cell by
            ' DescriptionChanged, with no reload from the API.
            AddHandler oidesc.DescriptionChanged, AddressOf DescriptionChanged
            Try
                oidesc.ShowDialog(Me)
            Catch ex As Exception
            End Try
        Catch ex As Exception
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Reads Doc Type, Doc ID, Key and Description from columns 0, 1, 3 and 4 of the current row; a
    ''' successful change raises AttachmentAdded, which reloads the grid.
    ''' </summary>
    Private Sub mnuChangeURL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuChangeURL.Click, tsbChangeURL.Click
        Dim docid As String = grdMain.GetCellValue(1, grdMain.GetCurrentRow).ToString
        Dim key As String = grdMain.GetCellValue(3, grdMain.GetCurrentRow).ToString
        Dim docType As String = grdMain.GetCellValue(0, grdMain.GetCurrentRow).ToString
        Dim description As String = grdMain.GetCellValue(4, grdMain.GetCurrentRow).ToString
        Dim oiAddChng As New frmUploadFileChange(_District, _DistrictName, docid, key, docType, description, _addattchparmsvalid)
        AddHandler oiAddChng.AttachmentAdded, AddressOf AttachmentAdded
        Try
            oiAddChng.ShowDialog(Me)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The form is disabled during the synchronous reload and re-enabled in Finally, even if the
    ''' reload throws.
    ''' </summary>
    Private Sub mnuRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRefresh.Click, tsbRefresh.Click
        Try
            Me.Enabled = False
            RefreshData()
        Catch ex As Exception
        Finally
            Me.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Opens the upload dialog limited to _addattchparmsvalid; the button is only enabled when that
    ''' list is not Nothing.
    ''' </summary>
    Private Sub tsmImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbImport.Click, mnuImport.Click
        Dim oiAddChng As New frmUploadFileQuick(_District, _DistrictName, _User, _Year, _DocAPP, _addattchparmsvalid)
        AddHandler oiAddChng.AttachmentAdded, AddressOf AttachmentAdded
        Try
            oiAddChng.ShowDialog(Me)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub mnuURL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuURL.Click, tsbURL.Click
        ' Same dialog as the file upload, with the trailing True selecting URL mode.
        Dim oiAddChng As New frmUploadFileQuick(_District, _DistrictName, _User, _Year, _DocAPP, _addattchparmsvalid, True)
        AddHandler oiAddChng.AttachmentAdded, AddressOf AttachmentAdded
        Try
            oiAddChng.ShowDialog(Me)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' DeleteSelectedFile also re-enables the form on both of its paths before returning.
    ''' </summary>
    Private Sub tsbDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbDelete.Click, mnuDelete.Click
        Me.Enabled = False
        DeleteSelectedFile()
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Sends the selected row's DocID, Key and the user name as audit id; on success the grid
    ''' reloads, on failure the API error is shown and the grid is left unchanged.
    ''' </summary>
    Private Sub mnuUnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuUnDelete.Click, tsbUnDelete.Click

        Dim pDataRequest As New DTO.SysCtl.Attachments.AttachmentsDataRequestDto
        pDataRequest.DocId = CInt(grdMain("DocID", grdMain.RowIndex).Value.ToString)
        pDataRequest.DocKey = grdMain("Key", grdMain.RowIndex).Value.ToString
        pDataRequest.AuditId = TELTANORNetBase.TELTANORClass.UserName

        Dim strError As String = ""
        Dim lstResults As DTO.SysCtl.Attachments.AttachmentsListDto = Nothing
        Dim webSyncCalls As New WebApiSyncCalls(Of DTO.SysCtl.Attachments.AttachmentsListDto)
        If webSyncCalls.UpDateSingleRecord("/Attachments/UndeleteAttachmentDataQCC", lstResults, strError, pDataRequest) Then
            RefreshData()
            Me.Enabled = True
        Else
            Me.Enabled = True
            MsgBox(strError, MsgBoxStyle.OkOnly, "Upload Attachment")
            Exit Sub
        End If

    End Sub

    Private Sub tsbPrintGrid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbPrintGrid.Click, mnuPrintGrid.Click
        grdMain.OutputGrid()
    End Sub

    Private Sub tsbPrintForm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbPrintForm.Click, mnuPrint.Click
        TELTANORNetBase.TELTANORFormPrinter.PrintForm(Me, True, True)
    End Sub

    Private Sub tsmClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbClose.Click, mnuClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Same wait-cursor guard as the description change, so repeated clicks cannot start
    ''' overlapping downloads.
    ''' </summary>
    Private Sub mnuDisplayFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDisplayFile.Click, tsbDisplayFile.Click
        If Me.Cursor = Cursors.WaitCursor Then Exit Sub
        Try
            Me.Cursor = Cursors.WaitCursor
            DisplaySelectedFile()
            Exit Sub
        Catch ex As Exception
        Finally
            Me.Cursor = Cursors.Default
        End Try
        Exit Sub
    End Sub

    Private Sub grdMain_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles grdMain.CellDoubleClick
        If Me.Cursor = Cursors.WaitCursor Then Exit Sub
        Try
            Me.Cursor = Cursors.WaitCursor

            ' A double-click on a header has row index -1 and opens nothing.
            If e.RowIndex < 0 Then
                Exit Sub
            End If
            DisplaySelectedFile()
            Exit Sub
        Catch ex As Exception
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Delete, undelete and change-URL depend on the current row's Deleted and Type values, so
    ''' button state is recomputed whenever the current cell moves.
    ''' </summary>
    Private Sub grdMain_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdMain.CurrentCellChanged
        EnableDisableFields()
    End Sub

#Region "Data Handling Methods"

    Public Sub BindDataToGrid()
        grdMain.DataSource = dtAttachments
        grdMain.ReadOnly = True
    End Sub
    ''' <summary>
    ''' Downloads the row's bytes to the temp folder and opens them; rowIdx -1 means the current
    ''' row, and a negative current row (no selection) does nothing.
    ''' </summary>
    Public Sub DisplaySelectedFile(Optional rowIdx As Integer = -1)

        If rowIdx = -1 Then
            rowIdx = grdMain.GetCurrentRow
        End If

        If rowIdx < 0 Then Exit Sub

        Dim docid As String = grdMain("DocID", rowIdx).Value.ToString
        Dim key As String = grdMain("Key", rowIdx).Value.ToString
        ' Column 5 holds the file type, which becomes the file extension.
        Dim docType As String = CStr(grdMain.GetCellValue(5, rowIdx))
        Dim bits() As Byte = Nothing
        Dim strError As String = ""
        Dim webSyncCallGetImage As New WebApiSyncCalls(Of Byte())

        If webSyncCallGetImage.GetSingleRecordAsByteArray($"/Attachments/RetrieveAttachmentData/{docid}/{key}", bits, strError) Then
            ' The file name is the doc ID plus the file type, e.g. DocID 123 and type PDF give
            ' temp\123.PDF; an earlier download of the same attachment is overwritten.
            Dim filepath As String = TELTANORGlobal.TELTANORPathDataQCCUser & "\temp\" & docid & "." & docType
            File.WriteAllBytes(filepath, bits)
            ' URL attachments are launched with Process.Start; other types go through
            ' ShellExecuteA with the "open" verb and show-normal (1).
            If docType.Trim = "URL" Then
                Try
                    System.Diagnostics.Process.Start(filepath)
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "Attachments")
                    Exit Sub
                End Try
            Else
                Dim RetVal As Int32 = ShellExecuteA(Me.Handle, "open", filepath, "", "", 1)
                If RetVal <= 32 Then MsgBox("The attachment could not be opened.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "Attachments")
                Exit Sub
            End If
        Else
            ' When the download fails nothing is written and the API error text is shown.
            MsgBox(strError, MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "Attachments")
        End If

    End Sub

    ''' <summary>
    ''' Every column is stored as String; the names must match the DataPropertyName values set in
    ''' FormatMainGrid or the bound cells stay empty. Always returns "".
    ''' </summary>
    Private Function BuildDataTables() As String

        With dtAttachments
            .Columns.Add("gDocType", Type.GetType("System.String"))
            .Columns.Add("gDocID", Type.GetType("System.String"))
            .Columns.Add("gDocDate", Type.GetType("System.String"))
            .Columns.Add("gKey", Type.GetType("System.String"))
            .Columns.Add("gDescription", Type.GetType("System.String"))
            .Columns.Add("gFileType", Type.GetType("System.String"))
            .Columns.Add("gUploadDate", Type.GetType("System.String"))
            .Columns.Add("gTimesViewed", Type.GetType("System.String"))
            .Columns.Add("gLastUser", Type.GetType("System.String"))
            .Columns.Add("gLastUserDate", Type.GetType("System.String"))
            .Columns.Add("gLastUserTime", Type.GetType("System.String"))
            .Columns.Add("gDistrict", Type.GetType("System.String"))
            .Columns.Add("gDeleted", Type.GetType("System.String"))
        End With

        Return ""

    End Function

    ''' <summary>
    ''' Handler for frmUploadChgDesc.DescriptionChanged; updates only column 4 of the current row,
    ''' and any failure is ignored.
    ''' </summary>
    Private Sub DescriptionChanged(NewDesc As String)
        Try
            grdMain.SetCellValue(4, grdMain.GetCurrentRow, NewDesc)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Handler for AttachmentAdded raised by the upload and change dialogs; reloads with the form
    ''' disabled, re-enabling it in Finally.
    ''' </summary>
    Private Sub AttachmentAdded()
        Try
            Me.Enabled = False
            RefreshData()
        Catch ex As Exception
        Finally
            Me.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Confirmation is asked only when the row is already flagged deleted (column 12 = "Y"), as
    ''' that delete is permanent; rows not yet flagged are deleted without a prompt.
    ''' </summary>
    Private Sub DeleteSelectedFile()
        If grdMain.GetCellValue(12, grdMain.GetCurrentRow).ToString.Trim = "Y" Then
            Dim delanswer As Integer = MsgBox("Are you sure you want to permanently delete this attachment?", MsgBoxStyle.YesNo, "Attachments")
            If delanswer = vbNo Then
                Exit Sub
            End If
        End If

        Dim docid As String = grdMain("DocID", grdMain.RowIndex).Value.ToString
        Dim key As String = grdMain("Key", grdMain.RowIndex).Value.ToString
        ' The flag becomes the last URL segment, e.g. DocID 57, key K and _SU True call
        ' /Attachments/DeleteAttachmentData/57/K/Y.
        Dim susecflag As String = "N"
        If _SU Then
            susecflag = "Y"
        End If

        Dim strError As String = ""
        Dim webSyncCallDeleteImage As New WebApiSyncCalls(Of String)
        If webSyncCallDeleteImage.DeleteSingleRecord($"/Attachments/DeleteAttachmentData/{docid}/{key}/{susecflag}", strError) Then
            RefreshData()
            DisplayStatus("Record deleted")
            Me.Enabled = True
        Else
            Me.Enabled = True
            MsgBox(strError, MsgBoxStyle.OkOnly, "Upload Attachment")
        End If
        ' Runs on success and on failure alike, so the grid and the calling screen reflect the
        ' server state either way.
        RefreshData()
        RefreshCallingScreen()
    End Sub

    ''' <summary>
    ''' Reload, then notify the caller with the new type list, then recompute buttons; any exception
    ''' is swallowed, leaving what was loaded so far.
    ''' </summary>
    Private Sub RefreshData()
        Try
            GetAttachmentData()
            RefreshCallingScreen()
            EnableDisableFields()
        Catch ex As Exception
        End Try

    End Sub
    Private Sub RefreshCallingScreen()
        Try
            RaiseEvent RecordsChanged(_DocTypesWAttachments)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Clears the table and the type list, then sends one list request per viewable type, keyed by
    ''' app, district, user, type, reference and full year.
    ''' </summary>
    Private Sub GetAttachmentData()
        Try
            'clear the data
            dtAttachments.Rows.Clear()
        Catch ex As Exception
        End Try
        _DocTypesWAttachments.Clear()


        For Each attparam In _attchparmsvalid

            Dim pDataRequest As New DTO.SysCtl.Attachments.AttachmentsListRequestDto
            pDataRequest.AppId = _DocAPP
            pDataRequest.DiNo = CInt(_District)
            pDataRequest.User = _User
            pDataRequest.DocType = attparam.DocType
            pDataRequest.Key = attparam.DocRef
            pDataRequest.YrNo = CInt(getFullYear(_Year))
            Dim strError As String = ""
            Dim lstResults As List(Of DTO.SysCtl.Attachments.AttachmentsListDto) = Nothing
            Dim webSyncCalls As New WebApiSyncCalls(Of DTO.SysCtl.Attachments.AttachmentsListDto)
            Dim booStatus As Boolean = webSyncCalls.GetListFromQuery("/Attachments/GetAttachmentsList", lstResults, strError, pDataRequest)



            ' A type is reported as having attachments when the API returned any row, even if
            ' every row is deleted and hidden from a non-_SU user.
            If lstResults IsNot Nothing AndAlso lstResults.Count > 0 Then
                _DocTypesWAttachments.Add(attparam.DocType)
            End If

            If Not lstResults Is Nothing Then
                For Each attdat As DTO.SysCtl.Attachments.AttachmentsListDto In lstResults
                    AddAttachmentToDataset(attdat, _SU)
                Next
            End If
            ' A failed request only sets the status message and the loop continues, so when
            ' several types fail only the last error stays visible.
            If Not booStatus Then
                DisplayStatus(strError)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Appends one API record as a grid row; unless pSU is True, records flagged "Y" as deleted are
    ''' skipped. A record whose DocType is Nothing fails on Trim and is dropped silently.
    ''' </summary>
    Public Sub AddAttachmentToDataset(ByVal pData As TELTANORNetRestClients.DTO.SysCtl.Attachments.AttachmentsListDto, pSU As Boolean)
        Try
            If Not pSU Then
                If pData.DeletedFlag = "Y" Then
                    Exit Sub
                End If
            End If
            Dim row As DataRow = dtAttachments.NewRow

            row("gDocType") = pData.DocType.Trim
            row("gDocID") = pData.DocId
            row("gDocDate") = pData.DocDate
            row("gKey") = pData.DocKey
            row("gDescription") = pData.Description
            row("gFileType") = pData.FileType
            row("gUploadDate") = pData.UploadDate
            row("gTimesViewed") = pData.ViewCount
            row("gLastUser") = pData.RemUserId
            row("gLastUserDate") = pData.LastViewDate
            row("gLastUserTime") = pData.LastViewTime
            row("gDistrict") = pData.DiNo
            row("gDeleted") = pData.DeletedFlag
            dtAttachments.Rows.Add(row)

        Catch ex As Exception
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Columns.Clear lets this run from both the parameterless constructor and Load. With
    ''' AutoGenerateColumns off only these 13 columns appear, and their order fixes the indices used
    ''' elsewhere: 0 Doc Type, 1 Doc ID, 3 Key, 4 Description, 5 Type, 12 Deleted.
    ''' </summary>
    Private Sub FormatMainGrid()
        With grdMain

            .Columns.Clear()
            .AutoGenerateColumns = False
            .AutoTabInReadOnlyCell = True
            .GridFont = New System.Drawing.Font("Courier New", 9, FontStyle.Regular, GraphicsUnit.Point, 0)
            .HeaderFont = New System.Drawing.Font("Courier New", 9, FontStyle.Regular, GraphicsUnit.Point, 0)
            ' Made editable here, but BindDataToGrid sets ReadOnly True again once data is bound.
            .Editable = True
            .ReadOnly = False
            .AllowUserToOrderColumns = True
            .RowHeadersWidth = 25
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            'column1
            .Columns.Add("DocType", "DocType")
            .Columns("DocType").HeaderText = "Doc Type"
            .Columns("DocType").Width = 40
            .Columns("DocType").ReadOnly = True
            .Columns("DocType").Visible = True
            .Columns("DocType").SortMode = DataGridViewColumnSortMode.Automatic
            .Columns("DocType").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns("DocType").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns("DocType").DataPropertyName = "gDocType"

            'column2
            .Columns.Add("DocID", "DocID")
            .Columns("DocID").HeaderText = "Doc ID"
            .Columns("DocID").Width = 90
            .Columns("DocID").ReadOnly = True
            .Columns("DocID").Visible = True
            .Columns("DocID").SortMode = DataGridViewColumnSortMode.Automatic
            .Columns("DocID").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns("DocID").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns("DocID").DataPropertyName = "gDocID"


            'column3
            .Columns.Add("DocDate", "DocDate")
            .Columns("DocDate").HeaderText = "Doc Date"
            .Columns("DocDate").Width = 80
            .Columns("DocDate").ReadOnly = True
            .Columns("DocDate").Visible = True
            .Columns("DocDate").SortMode = DataGridViewColumnSortMode.Automatic
            .Columns("DocDate").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns("DocDate").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns("DocDate").DataPropertyName = "gDocDate"

            'column4
            .Columns.Add("Key", "Key")
            .Columns("Key").HeaderText = "Key"
            .Columns("Key").Width = 150
            .Columns("Key").ReadOnly = True
            ' Hidden but still read by name when opening, deleting and undeleting.
            .Columns("Key").Visible = False
            .Columns("Key").SortMode = DataGridViewColumnSortMode.Automatic
            .Columns("Key").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns("Key").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns("Key").DataPropertyName = "gKey"

            'column5
            .Columns.Add("Description", "Description")
            .Columns("Description").HeaderText = "Description"
            .Columns("Description").Width = 150
            .Columns("Description").ReadOnly = True
            .Columns("Description").Visible = True
            .Columns("Description").SortMode = DataGridViewColumnSortMode.Automatic
            .Columns("Description").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns("Description").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns("Description").DataPropertyName = "gDescription"

            'column6
            .Columns.Add("FileType", "FileType")
            .Columns("FileType").HeaderText = "Type"
            .Columns("FileType").Width = 40
            .Columns("FileType").ReadOnly = True
            .Columns("FileType").Visible = True
            .Columns("FileType").SortMode = DataGridViewColumnSortMode.Automatic
            .Columns("FileType").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns("FileType").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns("FileType").DataPropertyName = "gFileType"

            'column7
            .Columns.Add("UploadDate", "UploadDate")
            .Columns("UploadDate").HeaderText = "Upload Date"
            .Columns("UploadDate").Width = 80
            .Columns("UploadDate").ReadOnly = True
            .Columns("UploadDate").Visible = True
            .Columns("UploadDate").SortMode = DataGridViewColumnSortMode.Automatic
            .Columns("UploadDate").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .Columns("UploadDate").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns("UploadDate").DataPropertyName = "gUploadDate"

            'column8
            .Columns.Add("TimesViewed", "TimesViewed")
            .Columns("TimesViewed").HeaderText = "Times Viewed"
            .Columns("TimesViewed").Width = 55
            .Columns("TimesViewed").ReadOnly = True
            .Columns("TimesViewed").Visible = True
            .Columns("TimesViewed").SortMode = DataGridViewColumnSortMode.Automatic
            .Columns("TimesViewed").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns("TimesViewed").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns("TimesViewed").DataPropertyName = "gTimesViewed"

            'column9
            .Columns.Add("LastUser", "LastUser")
            .Columns("LastUser").HeaderText = "Last User"
            .Columns("LastUser").Width = 100
            .Columns("LastUser").ReadOnly = True
            .Columns("LastUser").Visible = True
            .Columns("LastUser").SortMode = DataGridViewColumnSortMode.Automatic
            .Columns("LastUser").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns("LastUser").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns("LastUser").DataPropertyName = "gLastUser"

            'column10
            .Columns.Add("LastUserDate", "LastUserDate")
            .Columns("LastUserDate").HeaderText = "Last Date"
            .Columns("LastUserDate").Width = 80
            .Columns("LastUserDate").ReadOnly = True
            .Columns("LastUserDate").Visible = True
            .Columns("LastUserDate").SortMode = DataGridViewColumnSortMode.Automatic
            .Columns("LastUserDate").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns("LastUserDate").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns("LastUserDate").DataPropertyName = "gLastUserDate"

            'column11
            .Columns.Add("LastUserTime", "LastUserTime")
            .Columns("LastUserTime").HeaderText = "Last Time"
            .Columns("LastUserTime").Width = 50
            .Columns("LastUserTime").ReadOnly = True
            .Columns("LastUserTime").Visible = True
            .Columns("LastUserTime").SortMode = DataGridViewColumnSortMode.Automatic
            .Columns("LastUserTime").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .Columns("LastUserTime").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns("LastUserTime").DataPropertyName = "gLastUserTime"

            'column12
            .Columns.Add("District", "District")
            .Columns("District").HeaderText = "Dist"
            .Columns("District").Width = 40
            .Columns("District").ReadOnly = True
            .Columns("District").Visible = True
            .Columns("District").SortMode = DataGridViewColumnSortMode.Automatic
            .Columns("District").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns("District").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns("District").DataPropertyName = "gDistrict"

            'column13
            .Columns.Add("Deleted", "Deleted")
            .Columns("Deleted").HeaderText = "Deleted"
            .Columns("Deleted").Width = 65
            .Columns("Deleted").ReadOnly = True
            ' Shown only when _SU is set; when FormatMainGrid runs from the parameterless
            ' constructor _SU is still False, so the column is hidden.
            If _SU = True Then
                .Columns("Deleted").Visible = True
            Else
                .Columns("Deleted").Visible = False
            End If
            .Columns("Deleted").SortMode = DataGridViewColumnSortMode.Automatic
            .Columns("Deleted").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("Deleted").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns("Deleted").DataPropertyName = "gDeleted"

        End With
        ' Applied after the columns are defined, so a saved layout overrides the widths and
        ' visibility set above.
        LoadGridSettings(grdMain, True, True, False, "frmAttachmentsGrid")

    End Sub

    ''' <summary>
    ''' Writes to this form's status strip; GetAttachmentData and DeleteSelectedFile use it for API
    ''' errors and confirmations.
    ''' </summary>
    Private Sub DisplayStatus(ByVal msg As String)
        TELTANORNetBase.TELTANORStatusStripManager.setStatusMessage(Me, msg)
    End Sub

    ''' <summary>
    ''' Display needs at least one row; upload needs a non-Nothing _addattchparmsvalid; undelete is
    ''' visible only to _SU users and enabled only on a row flagged deleted.
    ''' </summary>
    Private Sub EnableDisableFields()
        If grdMain.RowCount < 1 Then
            mnuDisplayFile.Enabled = False
            tsbDisplayFile.Enabled = False
        Else
            mnuDisplayFile.Enabled = True
            tsbDisplayFile.Enabled = True
        End If
        If _addattchparmsvalid IsNot Nothing Then
            mnuImport.Enabled = True
            tsbImport.Enabled = True
            mnuURL.Enabled = True
            tsbURL.Enabled = True
        Else
            mnuImport.Enabled = False
            tsbImport.Enabled = False
            mnuURL.Enabled = False
            tsbURL.Enabled = False
        End If
        If _SU Then
            mnuUnDelete.Visible = True
            tsbUnDelete.Visible = True

        Else
            mnuUnDelete.Visible = False
            tsbUnDelete.Visible = False
        End If

        ' The current-row reads below can throw when no row is current; the Try leaves the buttons
        ' as already set in that case.
        Try
            If grdMain.RowCount < 1 Then
                mnuUnDelete.Enabled = False
                tsbUnDelete.Enabled = False
                mnuDelete.Enabled = False
                tsbDelete.Enabled = False
                mnuChangeURL.Enabled = False
                tsbChangeURL.Enabled = False
                mnuChangeDesc.Enabled = False
                tsbChangeDesc.Enabled = False
            Else

                ' Without upload rights every edit action is disabled, including delete and
                ' undelete, even for _SU users.
                If _addattchparmsvalid Is Nothing Then
                    mnuUnDelete.Enabled = False
                    tsbUnDelete.Enabled = False
                    mnuDelete.Enabled = False
                    tsbDelete.Enabled = False
                    mnuChangeDesc.Enabled = False
                    tsbChangeDesc.Enabled = False
                    mnuChangeURL.Enabled = False
                    tsbChangeURL.Enabled = False
                Else
                    If _SU AndAlso grdMain.GetCellValue(12, grdMain.GetCurrentRow).ToString.Trim = "Y" Then
                        mnuUnDelete.Enabled = True
                        tsbUnDelete.Enabled = True
                    Else
                        mnuUnDelete.Enabled = False
                        tsbUnDelete.Enabled = False
                    End If
                    mnuDelete.Enabled = True
                    tsbDelete.Enabled = True
                    mnuChangeDesc.Enabled = True
                    tsbChangeDesc.Enabled = True
                    ' Changing the attachment is offered only for rows whose Type column is URL.
                    If grdMain.GetCellValue(5, grdMain.GetCurrentRow).ToString.Trim = "URL" Then
                        If _addattchparmsvalid IsNot Nothing Then
                            mnuChangeURL.Enabled = True
                            tsbChangeURL.Enabled = True
                        Else
                            mnuChangeURL.Enabled = False
                            tsbChangeURL.Enabled = False
                        End If
                    Else
                        mnuChangeURL.Enabled = False
                        tsbChangeURL.Enabled = False
                    End If
                End If

            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Gives menu items and toolbar buttons the same icon for each action; the toolbar tooltips
    ''' also show the shortcut keys.
    ''' </summary>
    Private Sub SetupIcons()
        mnuPrint.ToolTipText = "Print this Form"
        mnuPrint.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoPRINTSCREEN24").ToBitmap
        mnuClose.ToolTipText = "Close this Form"
        mnuClose.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoEXITS24").ToBitmap
        mnuPrintGrid.ToolTipText = "Grid Output"
        mnuPrintGrid.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoGRIDOUTPUT24").ToBitmap
        mnuDisplayFile.ToolTipText = "Display File"
        mnuDisplayFile.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoDOC24").ToBitmap
        mnuDelete.ToolTipText = "Delete File"
        mnuDelete.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoDELETE24").ToBitmap
        mnuUnDelete.ToolTipText = "UnDelete File"
        mnuUnDelete.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoWIZARD24").ToBitmap
        mnuImport.ToolTipText = "Upload File"
        mnuImport.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoQUICKADD24").ToBitmap
        mnuURL.ToolTipText = "Upload Attachment"
        mnuURL.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoWORLD24").ToBitmap
        mnuRefresh.ToolTipText = "Refresh"
        mnuRefresh.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoREFRESH24").ToBitmap
        mnuChangeURL.ToolTipText = "Change Attachment"
        mnuChangeURL.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoUP24").ToBitmap
        mnuChangeDesc.ToolTipText = "Change Description"
        mnuChangeDesc.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoHEADING124").ToBitmap
        '**Tool Bar
        tsbChangeDesc.ToolTipText = "Change Description [F7]"
        tsbChangeDesc.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoHEADING124").ToBitmap
        tsbImport.ToolTipText = "Upload File"
        tsbImport.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoQUICKADD24").ToBitmap
        tsbURL.ToolTipText = "Upload URL"
        tsbURL.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoWORLD24").ToBitmap
        tsbClose.ToolTipText = "Close [F12]"
        tsbClose.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoEXITS24").ToBitmap
        tsbPrintForm.ToolTipText = "Print this Form [F11]"
        tsbPrintForm.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoPRINTSCREEN24").ToBitmap
        tsbPrintGrid.ToolTipText = "Grid Output [Shift + F11]"
        tsbPrintGrid.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoGRIDOUTPUT24").ToBitmap
        tsbDisplayFile.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoDOC24").ToBitmap
        tsbDisplayFile.ToolTipText = "Display File [Alt + F11]"
        tsbDelete.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoDELETE24").ToBitmap
        tsbDelete.ToolTipText = "Delete File [Ctrl + F8]"
        tsbUnDelete.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoWIZARD24").ToBitmap
        tsbUnDelete.ToolTipText = "Undelete File [Ctrl + Shift + F8]"
        tsbRefresh.ToolTipText = "Refresh [F3]"
        tsbRefresh.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoREFRESH24").ToBitmap
        tsbChangeURL.ToolTipText = "Change Attachment [F6]"
        tsbChangeURL.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoUP24").ToBitmap

    End Sub

    ''' <summary>
    ''' If building the caption throws, it is rebuilt with "NO NAME" in place of the district name.
    ''' </summary>
    Private Sub setupFormCaption()
        Try
            TELTANORNetBase.CoreRoutines.SetupFormCaption(Me, "Manage Attachments", TELTANORNetBase.TELTANORClass.UserDiNo + " - " + _DistrictName, "TELTANOR/OASIS")
        Catch ex As Exception
            TELTANORNetBase.CoreRoutines.SetupFormCaption(Me, "Manage Attachments", TELTANORNetBase.TELTANORClass.UserDiNo + " - " + "NO NAME", "TELTANOR/OASIS")
        End Try
    End Sub

    ''' <summary>
    ''' Clears the shared error state and shows a status message; it returns Not hadDBError, and
    ''' nothing between the reset and the return sets that flag.
    ''' </summary>
    Friend Function DeleteFile() As Boolean
        holdDBError = ""
        hadDBError = False
        DisplayStatus("Deleting File...")

        Return Not hadDBError
    End Function

    ''' <summary>
    ''' Created by its field initializer before any constructor body runs, so the main constructor
    ''' can read CanSeeDeletedAttachments even without an ATCHSU row.
    ''' </summary>
    Friend usersecAtchSU As New TELTANORNetRestClients.UserSecs.ATCHSU
    ''' <summary>
    ''' Decides whether deleted rows are loaded, the Deleted column shows, undelete is offered, and
    ''' "Y" is sent as the last delete URL segment.
    ''' </summary>
    Dim _SU As Boolean
End Class
