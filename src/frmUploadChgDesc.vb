' A dialog that edits the description of one attachment on the server. The caller supplies the
' document ID, the current description and a district name. Load sets up icons, caption and status
' strips, restores saved form settings and fills the textbox. Save, from the toolbar or menu,
' checks the text, sends it through a synchronous web API call and, on success, raises
' DescriptionChanged and closes. Closing the form saves its settings.
Imports LorroZo.TELTANORNetBase
Imports LorroZo.ConstantsAndStructures
Imports TELTANORNetRestClients.DTO.SysCtl.Attachments
Imports TELTANORNetRestClients

Public Class frmUploadChgDesc

    ''' <summary>
    ''' This is created in Load and is Nothing before then, which is why the Mode setter wraps its
    ''' use in a Try.
    ''' </summary>
    Private _SSManager As TELTANORNetBase.TELTANORStatusStripManager

    Private _InitialLoad As Boolean = False
    Private _Mode As TELTANOREnumerations.DATA_FORM_MODE
    ' Web API Sockets Proxy
    Private Shared mySocket As TELTANORNetBase.TELTANORSocketProxy
    Private Shared holdDBError As String = ""
    Private Shared hadDBError As Boolean = False

    ''' <summary>
    ''' This identifies the attachment to update and is sent as DocId in the request DTO.
    ''' </summary>
    Private _DocID As String = ""
    Private _Description As String = ""
    ''' <summary>
    ''' This is raised only after the server accepts the update, just before the form closes.
    ''' </summary>
    Public Event DescriptionChanged(ByVal NewDescription As String)
    Private _DistrictName As String = ""

    ''' <summary>
    ''' The constructor only stores the arguments: the description reaches the textbox in Load, and
    ''' the district name is used in the caption.
    ''' </summary>
    Public Sub New(pDocID As String, pDesc As String, pDistrictName As String)
        InitializeComponent()
        Me.Icon = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoGLAPPLICATION24")
        _DocID = pDocID
        _Description = pDesc
        _DistrictName = pDistrictName
    End Sub

    Public Property Mode() As TELTANOREnumerations.DATA_FORM_MODE
        Get
            Return _Mode
        End Get
        Set(ByVal Value As TELTANOREnumerations.DATA_FORM_MODE)
            ' The value is stored before the strip setup, so a Mode assigned before Load still
            ' takes effect when Load sets up the strips.
            _Mode = Value
            Try
                _SSManager.SetUpStatusStrips(True, True, True, True, False, True, True, True, True, TELTANOREnumerations.TELTANORStatusStripMode.Standard,
                                             Mode)
            Catch ex As Exception
                'Not enough has been done in the background to setup the Status Strips
            End Try
        End Set
    End Property

    Private Sub frmUploadChgDesc_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        SetupIcons()
        setupFormCaption()
        ' The manager must exist before SetUpStatusStrips is called, so this comes ahead of the
        ' strip setup.
        _SSManager = New TELTANORNetBase.TELTANORStatusStripManager(Me)
        _SSManager.SetUpStatusStrips(True, True, True, True, False, True, True, True, True, TELTANOREnumerations.TELTANORStatusStripMode.Standard,
                                     Mode)
        LoadSettings()
        txtDesc.Text = _Description
    End Sub

    Private Sub frmUploadChgDesc_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        SaveSettings()
    End Sub

    Private Sub tsbSave_Click(sender As System.Object, e As System.EventArgs) Handles tsbSave.Click, mnuSave.Click
        ' The wait cursor serves as a busy flag, so a second Save while one is still running
        ' returns at once.
        If Me.Cursor = Cursors.WaitCursor Then Exit Sub
        Try
            Me.Cursor = Cursors.WaitCursor
            SaveData()
        Catch ex As Exception

        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub tsmClose_Click(sender As System.Object, e As System.EventArgs) Handles mnuClose.Click, tsbClose.Click
        ' The same wait-cursor check keeps Close from running while a save is in progress.
        If Me.Cursor = Cursors.WaitCursor Then Exit Sub
        Try
            Me.Cursor = Cursors.WaitCursor
            Me.Close()
        Catch ex As Exception

        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub SaveSettings()
        SaveFormSettings(Me, "")
    End Sub

    Private Sub LoadSettings()
        LoadFormSettings(Me, 524, 202, "")
    End Sub

    Private Sub SaveData()
        Try
            ' Blank or whitespace-only text is rejected before any call is made, and the form
            ' stays open for editing.
            If txtDesc.Text.Trim = "" Then
                MsgBox("A description must be entered.", MsgBoxStyle.OkOnly, "Upload File")
                Exit Sub
            End If
            ' Disabling the form blocks edits during the synchronous call, and the Finally
            ' re-enables it on every path, including exceptions.
            Me.Enabled = False
            Dim oWebApiCalls As New TELTANORNetRestClients.WebApiSyncCalls(Of AttachmentsListDto)
            Dim TheDTO As New AttachmentsDescDto
            TheDTO.DocId = _DocID
            TheDTO.Description = txtDesc.Text.Trim
            Dim strError As String = ""
            ' When this returns False, the text left in strError is shown to the user and the form
            ' stays open.
            If oWebApiCalls.UpDateSingleRecord("/Attachments/UpdateDescriptionAttachmentDataQCC",
                                               Nothing, strError, TheDTO) Then
                ' Handlers receive the trimmed value that was sent.
                RaiseEvent DescriptionChanged(txtDesc.Text.Trim)
                Me.Enabled = True
                Me.Close()
            Else
                Me.Enabled = True
                MsgBox(strError, MsgBoxStyle.OkOnly, "Upload Attachment")
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Upload Attachment")
        Finally
            Me.Enabled = True
        End Try
    End Sub

    Private Sub DisplayStatus(ByVal msg As String)
        TELTANORNetBase.TELTANORStatusStripManager.setStatusMessage(Me, msg)
    End Sub

    ''' <summary>
    ''' The menu and toolbar versions of Save and Close get the same icons, and each pair is wired
    ''' to the same handler.
    ''' </summary>
    Private Sub SetupIcons()
        mnuClose.ToolTipText = "Close this Form"
        mnuClose.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoEXITS24").ToBitmap
        mnuSave.ToolTipText = "Upload File"
        mnuSave.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoDISJ24").ToBitmap

        tsbClose.ToolTipText = "Close [F12]"
        tsbClose.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoEXITS24").ToBitmap
        tsbSave.ToolTipText = "Upload File [F9]"
        tsbSave.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoDISJ24").ToBitmap
    End Sub

    Private Sub setupFormCaption()
        Try
            CoreRoutines.SetupFormCaption(Me, "Change Description", _
                         TELTANORClass.UserDiNo & " - " & _DistrictName, "TELTANOR/OASIS")
        Catch ex As Exception
            ' If building the caption with the district name throws, this fallback puts "NO NAME"
            ' in its place.
            CoreRoutines.SetupFormCaption(Me, "Change Description", _
                         TELTANORClass.UserDiNo & " - NO NAME", "TELTANOR/OASIS")
        End Try
    End Sub

End Class
