' Lets the user change the reference address and description of an existing URL attachment. The
' constructor stores the document's identifiers, description, type and allowed document types, and
' the Load handler builds the drop-downs and status strip before LoadData fetches the stored
' shortcut bytes and fills the boxes. Editing either text box sets the shared dirty flag, and
' EnableDisableFields turns the Save menu item and button on from it. SaveData checks both boxes,
' sends the document number, description and reference in one update call, raises AttachmentAdded
' on success and closes; window size and position are saved on closing and restored on load.
Imports System.IO
Imports TELTANORNetRestClients.DTO.SysCtl.Attachments
Imports LorroZo.ConstantsAndStructures
Imports LorroZo.TELTANORNetBase

Public Class frmUploadFileChange

    ''' <summary>
    ''' Created in the Load handler, so anything that touches it (the Mode setter,
    ''' UpdateProgressBar) finds it Nothing if it runs before Load.
    ''' </summary>
    Private _SSManager As TELTANORNetBase.TELTANORStatusStripManager
    Private _InitialLoad As Boolean = False ' Initial Load Flag
    Private _Mode As TELTANOREnumerations.DATA_FORM_MODE
    Private Shared mySocket As TELTANORSocketProxy

    ''' <summary>
    ''' True once either text box has changed; EnableDisableFields enables both Save controls only
    ''' while it is True.
    ''' </summary>
    Private _booDirty As Boolean = False

    Private _FileNumber As String = ""
    Private _District As String = ""
    Private _DocNum As String = ""
    Private _DocKey As String = ""
    Private _DocType As String = ""
    Private _Desc As String = ""

    ''' <summary>
    ''' Raised only after the server accepts the update in SaveData, just before the form closes, so
    ''' listeners can reload their attachment lists.
    ''' </summary>
    Public Event AttachmentAdded()
    Private _DistrictName As String = ""
    Private _addattchparms As List(Of ModGlobal.AttachmemtParms)

    ''' <summary>
    ''' Only stores the arguments; the grid of drop-down rows is built from pAttachmemtParms later
    ''' in Load, so the list must be set by the time the form is shown.
    ''' </summary>
    Public Sub New(ByVal pDistrict As String, ByVal pDistrictName As String, ByVal pDocNum As String, ByVal pDocKey As String, ByVal pDocType As String, ByVal pDesc As String, ByVal pAttachmemtParms As List(Of ModGlobal.AttachmemtParms))

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        Me.Icon = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoGLAPPLICATION24")

        ' Add any initialization after the InitializeComponent() call.
        Me._District = pDistrict

        Me._DocNum = pDocNum
        Me._DocKey = pDocKey
        Me._DocType = pDocType
        Me._Desc = pDesc
        ' Shown in the caption by setupFormCaption as user number, a dash and this name.
        Me._DistrictName = pDistrictName     ' District name to show in form caption
        Me._addattchparms = pAttachmemtParms
    End Sub

    Public Property Mode() As TELTANOREnumerations.DATA_FORM_MODE
        Get
            Return Me._Mode

        End Get
        Set(ByVal value As TELTANOREnumerations.DATA_FORM_MODE)
            Me._Mode = value
            Try
                ' Before Load has run _SSManager is Nothing, so this call throws and the empty
                ' Catch swallows it; the status strip is then set up in Load with whatever Mode
                ' holds by then.
                Me._SSManager.SetUpStatusStrips(True, True, True, True, False, True, True, True, True,
                                                    TELTANOREnumerations.TELTANORStatusStripMode.Message,
                                                    Me.Mode)
            Catch ex As Exception

            End Try

            ' Refreshes the Save controls from the dirty flag when the mode changes.
            If Me._InitialLoad = False Then Me.EnableDisableFields()
        End Set
    End Property

    ''' <summary>
    ''' The order matters: LoadDropdowns must bind cboDocType before LoadData selects the stored
    ''' type in it, and the status strip manager must exist before anything writes to the status
    ''' strip.
    ''' </summary>
    Private Sub frmUploadFileChange_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.SetupIcons()
        Me.LoadDropdowns()
        setupFormCaption()


        Me._SSManager = New TELTANORStatusStripManager(Me)

        Me._SSManager.SetUpStatusStrips(True, True, True, True, False, True, True, True, True,
                                                    TELTANOREnumerations.TELTANORStatusStripMode.Message,
                                                    Me.Mode)


        Me.LoadSettings()

        ' The dirty flag is still False here, so both Save controls start disabled.
        Me.EnableDisableFields()
        lblFile.Text = "Reference :"
        Me.lblType.Text = "Reference Type:"
        Me.txtURL.Visible = True
        ' Selects the single "URL" row that LoadDropdowns put in the file type list, replacing the
        ' blank selection it left; both combo boxes are then locked so only the reference and
        ' description can change.
        Me.cboFileType.SelectedValue = "URL"
        Me.cboFileType.Editable = False
        Me.cboDocType.Editable = False

        ' Runs last so the fetched text and the document type land in controls that are already
        ' bound and visible.
        Me.LoadData()

    End Sub
    Private Sub frmUploadFileChange_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Stores the window's size and position so LoadSettings can restore them next time.
        Me.SaveSettings()
    End Sub

    Private Sub tsbSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSave.Click,
                                                                                                  tsbSave.Click
        Me.SaveData()

    End Sub
    Private Sub tsmClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClose.Click,
                                                                                               tsbClose.Click

        Me.Close()
    End Sub
    ''' <summary>
    ''' Each keystroke, and each assignment from LoadData, marks the form dirty and re-enables Save.
    ''' </summary>
    Private Sub txtURL_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtURL.TextChanged
        Me._booDirty = True
        EnableDisableFields()
    End Sub
    Private Sub txtDesc_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDesc.TextChanged
        Me._booDirty = True
        EnableDisableFields()
    End Sub

    Private Sub LoadDropdowns()
        Try
            ' The file type list holds one row, "URL"; the sort only fixes display order.
            Dim tTable As New DataTable("holdDataSet")
            tTable.Columns.Add("Value", Type.GetType("System.String"))
            tTable.Columns.Add("Description", Type.GetType("System.String"))

            Dim newrow = tTable.NewRow
            newrow!Value = "URL"
            newrow!Description = "URL"
            tTable.Rows.Add(newrow)


            tTable.DefaultView.Sort =
                        String.Format("{0} {1}", "Description", " ASC")
            Me.cboFileType.DataSource = tTable

            cboFileType.DisplayMember = "Description"
            cboFileType.ValueMember = "Value"

            ' No row has the value " ", so the combo box starts with nothing selected until the
            ' Load handler picks "URL".
            cboFileType.SelectedValue = " "

        Catch ex As Exception

        End Try

        Try
            Dim tTableDoc As New DataTable("holdDataSet")
            tTableDoc.Columns.Add("Value", Type.GetType("System.String"))
            tTableDoc.Columns.Add("Description", Type.GetType("System.String"))

            ' One row is added per parameter whose DocType matches a known code, in list order,
            ' with no sorting; unknown codes add nothing and a repeated code adds a repeated row.
            ' For example, parameters with types "PO", "XYZ" and "REQ" give two rows: "PO  -
            ' Purchase Order" then "REQ - Requisition". If the list is Nothing, the loop throws
            ' and the empty Catch leaves cboDocType unbound.
            For Each prm In _addattchparms
                Select Case prm.DocType
                    Case "REQ"
                        Dim newrow = tTableDoc.NewRow
                        newrow!Value = "REQ"
                        newrow!Description = "REQ - Requisition"
                        tTableDoc.Rows.Add(newrow)
                    Case "PO"
                        Dim newrow = tTableDoc.NewRow
                        newrow!Value = "PO"
                        newrow!Description = "PO  - Purchase Order"
                        tTableDoc.Rows.Add(newrow)
                    Case "PM"
                        Dim newrow = tTableDoc.NewRow
                        newrow!Value = "PM"
                        newrow!Description = "PM  - Payment"
                        tTableDoc.Rows.Add(newrow)
                    Case "PV"
                        Dim newrow = tTableDoc.NewRow
                        newrow!Value = "PV"
                        newrow!Description = "PV   - Pay Voucher"
                        tTableDoc.Rows.Add(newrow)
                    Case "CM"
                        Dim newrow = tTableDoc.NewRow
                        newrow!Value = "CM"
                        newrow!Description = "CM - Credit Memos"
                        tTableDoc.Rows.Add(newrow)
                    Case "LB"
                        Dim newrow = tTableDoc.NewRow
                        newrow!Value = "LB"
                        newrow!Description = "LB - Liabilities"
                        tTableDoc.Rows.Add(newrow)
                    Case "CL"
                        Dim newrow = tTableDoc.NewRow
                        newrow!Value = "CL"
                        newrow!Description = "CL - Payables Payments"
                        tTableDoc.Rows.Add(newrow)
                    Case "RC"
                        Dim newrow = tTableDoc.NewRow
                        newrow!Value = "RC"
                        newrow!Description = "RC - Revolving Cash"
                        tTableDoc.Rows.Add(newrow)
                    Case "EP"
                        Dim newrow = tTableDoc.NewRow
                        newrow!Value = "EP"
                        newrow!Description = "EP - Set Up Payables"
                        tTableDoc.Rows.Add(newrow)
                    Case "TC"
                        Dim newrow = tTableDoc.NewRow
                        newrow!Value = "TC"
                        newrow!Description = "TC - Travel Claims"
                        tTableDoc.Rows.Add(newrow)
                    Case "BA"
                        Dim newrow = tTableDoc.NewRow
                        newrow!Value = "BA"
                        newrow!Description = "BA - AP Batch"
                        tTableDoc.Rows.Add(newrow)
                    Case "CNTRCT"
                        Dim newrow = tTableDoc.NewRow
                        newrow!Value = "CNTRCT"
                        newrow!Description = "CNTRCT - Contract"
                        tTableDoc.Rows.Add(newrow)
                    Case "OTHER"
                        Dim newrow = tTableDoc.NewRow
                        newrow!Value = "OTHER"
                        newrow!Description = "OTHER - Other"
                        tTableDoc.Rows.Add(newrow)
                    Case "W9"
                        Dim newrow = tTableDoc.NewRow
                        newrow!Value = "W9"
                        newrow!Description = "W9 - W9"
                        tTableDoc.Rows.Add(newrow)
                    Case "FA"
                        Dim newrow = tTableDoc.NewRow
                        newrow!Value = "FA"
                        newrow!Description = "FA - Fixed Assets"
                        tTableDoc.Rows.Add(newrow)
                    Case "SA"
                        Dim newrow = tTableDoc.NewRow
                        newrow!Value = "SA"
                        newrow!Description = "SA - Adjustments"
                        tTableDoc.Rows.Add(newrow)
                    Case "BI"
                        Dim newrow = tTableDoc.NewRow
                        newrow!Value = "BI"
                        newrow!Description = "BI - Back Issues"
                        tTableDoc.Rows.Add(newrow)
                    Case "BO"
                        Dim newrow = tTableDoc.NewRow
                        newrow!Value = "BO"
                        newrow!Description = "BO - Backorders"
                        tTableDoc.Rows.Add(newrow)
                    Case "CI"
                        Dim newrow = tTableDoc.NewRow
                        newrow!Value = "CI"
                        newrow!Description = "CI - Cancelled Issues"
                        tTableDoc.Rows.Add(newrow)
                    Case "CR"
                        Dim newrow = tTableDoc.NewRow
                        newrow!Value = "CR"
                        newrow!Description = "CR - Credits"
                        tTableDoc.Rows.Add(newrow)
                    Case "IS"
                        Dim newrow = tTableDoc.NewRow
                        newrow!Value = "IS"
                        newrow!Description = "IS - Issues"
                        tTableDoc.Rows.Add(newrow)
                    Case "SO"
                        Dim newrow = tTableDoc.NewRow
                        newrow!Value = "SO"
                        newrow!Description = "SO - Orders"
                        tTableDoc.Rows.Add(newrow)
                    Case "SR"
                        Dim newrow = tTableDoc.NewRow
                        newrow!Value = "SR"
                        newrow!Description = "SR - Receipts"
                        tTableDoc.Rows.Add(newrow)
                    Case "SK"
                        Dim newrow = tTableDoc.NewRow
                        newrow!Value = "SK"
                        newrow!Description = "SK - Stock Items"
                        tTableDoc.Rows.Add(newrow)
                    Case "DC"
                        Dim newrow = tTableDoc.NewRow
                        newrow!Value = "DC"
                        newrow!Description = "DC - Cash Deposits"
                        tTableDoc.Rows.Add(newrow)
                    Case "JE"
                        Dim newrow = tTableDoc.NewRow
                        newrow!Value = "JE"
                        newrow!Description = "JE - Journal Entries"
                        tTableDoc.Rows.Add(newrow)
                    Case "TF"
                        Dim newrow = tTableDoc.NewRow
                        newrow!Value = "TF"
                        newrow!Description = "TF - Cash XFers(TF)"
                        tTableDoc.Rows.Add(newrow)
                    Case "TV"
                        Dim newrow = tTableDoc.NewRow
                        newrow!Value = "TV"
                        newrow!Description = "TV - Cash XFers(TV)"
                        tTableDoc.Rows.Add(newrow)
                    Case "TP"
                        Dim newrow = tTableDoc.NewRow
                        newrow!Value = "TP"
                        newrow!Description = "TP - Payroll Transfers"
                        tTableDoc.Rows.Add(newrow)
                    Case "TQ"
                        Dim newrow = tTableDoc.NewRow
                        newrow!Value = "TQ"
                        newrow!Description = "TQ - Payroll Transfers(X Fund)"
                        tTableDoc.Rows.Add(newrow)
                    ' Numeric codes carry HR descriptions; their value stays the six-digit code,
                    ' so LoadData can still select them by _DocType.
                    Case "001001"

                        Dim newrow = tTableDoc.NewRow
                        newrow!Value = "001001"
                        newrow!Description = "HR - New Position"
                        tTableDoc.Rows.Add(newrow)
                    Case "001002"
                        Dim newrow = tTableDoc.NewRow
                        newrow!Value = "001002"
                        newrow!Description = "HR - Replacement"
                        tTableDoc.Rows.Add(newrow)
                    Case "001003"
                        Dim newrow = tTableDoc.NewRow
                        newrow!Value = "001003"
                        newrow!Description = "HR - Extra Time"
                        tTableDoc.Rows.Add(newrow)
                End Select
            Next

            Me.cboDocType.DataSource = tTableDoc
            cboDocType.DisplayMember = "Description"
            cboDocType.ValueMember = "Value"

        Catch ex As Exception

        End Try

    End Sub
    Private Sub SaveSettings()
        'Saves user preferences
        LorroZo.TELTANORNetBase.SaveCustomSettings.SaveFormSettings(Me, "")
    End Sub

    ''' <summary>
    ''' Fetches the stored attachment bytes for the document number and key, decodes them as text
    ''' and shows them as the reference, with the description and type taken from the constructor
    ''' arguments.
    ''' </summary>
    Private Sub LoadData()
        Try

            Dim strError As String = ""
            Dim mybyteArray As Byte() = Nothing
            Dim webdao = New TELTANORNetRestClients.WebApiSyncCalls(Of Byte())()

            ' If the call returns False, the boxes stay empty and strError is shown.
            If webdao.GetSingleRecordAsByteArray($"/Attachments/RetrieveAttachmentData/{Me._DocNum}/{Me._DocKey}", mybyteArray, strError) Then

                ' Decodes with Encoding.Default, so the result depends on the platform's default
                ' encoding.
                Me.txtURL.Text = System.Text.Encoding.Default.GetString(mybyteArray)
                ' Stored references are in the Internet shortcut layout; stripping the section
                ' header, line break and "URL=" prefix leaves just the address. A body that uses
                ' another line ending or layout stays unchanged.
                Me.txtURL.Text = Me.txtURL.Text.Replace("[InternetShortcut]" & vbCrLf & "URL=", "")
                Me.txtDesc.Text = Me._Desc
                ' Needs cboDocType to be bound already; a type not in the list leaves the
                ' selection unchanged.
                Me.cboDocType.SelectedValue = Me._DocType

                ' The text assignments above raised TextChanged, which set the flag to True;
                ' clearing it here means only later user edits count as changes.
                Me._booDirty = False
            Else
                MsgBox(strError, MsgBoxStyle.OkOnly, "Upload Attachment")
            End If

        Catch ex As Exception
            ' Any exception, including a failed decode of a Nothing array, is shown to the user
            ' rather than closing the form.
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Upload Attachment")
        End Try
    End Sub

    Rem Class level, outside procedures
    Private Shared holdDBError As String = ""
    Private Shared hadDBError As Boolean = False
    Private Shared FirstReturn As Boolean = False

    ''' <summary>
    ''' The width and height are the fallback size handed to LoadFormSettings, used alongside any
    ''' saved settings.
    ''' </summary>
    Private Sub LoadSettings()
        Dim FORM_W As Integer
        Dim FORM_H As Integer

        ' The form's default size: its 610x236 client area with the window's borders.
        FORM_W = 626
        FORM_H = 275

        'Loads user preferences
        LorroZo.TELTANORNetBase.SaveCustomSettings.LoadFormSettings(Me, FORM_W, FORM_H, "")
    End Sub

    ''' <summary>
    ''' Validates, sends the update and closes on success; on any failure the form stays open with
    ''' the user's text intact.
    ''' </summary>
    Private Sub SaveData()

        Try

            Rem SaveData
            If Me.txtDesc.Text.Trim = "" Then
                MsgBox("A description must be entered.", MsgBoxStyle.OkOnly, "Upload File")
                Exit Sub
            End If

            If Me.txtURL.Text.Trim = "" Then
                MsgBox("A reference must be entered.", MsgBoxStyle.OkOnly, "Upload File")
                Exit Sub
            End If

            ' Disabling the form during the synchronous web call stops a second Save or edits
            ' while it runs.
            Me.Enabled = False

            Dim changeURLData As New AttachmentsURLChangeDto

            ' A non-numeric document number throws here; the Catch below shows the message and
            ' nothing is saved. _DocKey is not sent with the update.
            changeURLData.DocId = CInt(Me._DocNum)
            changeURLData.Description = Me.txtDesc.Text.Trim
            changeURLData.Reference = Me.txtURL.Text.Trim

            Dim webdao = New TELTANORNetRestClients.WebApiSyncCalls(Of AttachmentsUploadDto)()
            Dim strError As String = ""
            Dim pModel As AttachmentsUploadDto = Nothing

            ' pModel receives the server's reply, but success is judged only by the True or False
            ' result.
            If webdao.UpDateSingleRecord("/Attachments/UpdateURLDescriptionQCCAsync", pModel, strError, changeURLData) Then

                RaiseEvent AttachmentAdded()
                ' Re-enabled before Close so the form is usable by any AttachmentAdded handler
                ' that keeps it visible.
                Me.Enabled = True

                Me.Close()
            Else
                Me.Enabled = True
                MsgBox(strError, MsgBoxStyle.OkOnly, "Upload Attachment")

            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Upload Attachment")
        Finally
            ' Runs on every path, including the early validation exits and exceptions, so the form
            ' is never left disabled.
            Me.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Writes msg to this form's status strip through the manager's shared method, so it works
    ''' without the _SSManager instance.
    ''' </summary>
    Private Sub DisplayStatus(ByVal msg As String)

        TELTANORNetBase.TELTANORStatusStripManager.setStatusMessage(Me, msg)

    End Sub

    ''' <summary>
    ''' The Save menu item and toolbar button always share the same state, following only the dirty
    ''' flag.
    ''' </summary>
    Private Sub EnableDisableFields()

        If Me._booDirty = True Then

            Me.mnuSave.Enabled = True
            Me.tsbSave.Enabled = True

        Else

            Me.mnuSave.Enabled = False
            Me.tsbSave.Enabled = False

        End If
    End Sub
    ''' <summary>
    ''' The menu item and toolbar button for each action use the same icon; only the toolbar
    ''' tooltips show the F12 and F9 keys.
    ''' </summary>
    Private Sub SetupIcons()
        Me.mnuClose.ToolTipText = "Close this Form"
        Me.mnuClose.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoEXITS24").ToBitmap

        Me.mnuSave.ToolTipText = "Save"
        Me.mnuSave.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoDISJ24").ToBitmap

        Me.tsbClose.ToolTipText = "Close [F12]"
        Me.tsbClose.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoEXITS24").ToBitmap

        Me.tsbSave.ToolTipText = "Save [F9]"
        Me.tsbSave.Image = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoDISJ24").ToBitmap

    End Sub
    Private Sub setupFormCaption()
        Try
            ' The caption combines the current user number with the district name passed to the
            ' constructor.
            TELTANORNetBase.CoreRoutines.SetupFormCaption(Me, "Change Attachment", TELTANORNetBase.TELTANORClass.UserDiNo & " - " & Me._DistrictName, "TELTANOR/OASIS")
        Catch ex As Exception
            ' If building the caption throws, it is retried with "NO NAME" in place of the
            ' district name; a second failure is not caught.
            TELTANORNetBase.CoreRoutines.SetupFormCaption(Me, "Change Attachment", TELTANORNetBase.TELTANORClass.UserDiNo & " - " & "NO NAME", "TELTANOR/OASIS")
        End Try
   End Sub
    ''' <summary>
    ''' Shows or hides the progress panel and then sets its value, so Percent is applied even when
    ''' the panel is hidden; _SSManager must already exist, so this can only be called after Load.
    ''' </summary>
    Private Sub UpdateProgressBar(ByVal Percent As Integer, ByVal ProgressBarOn As Boolean)
        If ProgressBarOn = True Then
            Me._SSManager.ProgressbarPanel.Visible = True
        Else
            Me._SSManager.ProgressbarPanel.Visible = False
        End If
        Me._SSManager.ProgressbarPanel.Value = Percent
    End Sub

End Class
