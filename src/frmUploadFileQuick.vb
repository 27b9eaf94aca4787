' Dialog that attaches either a local file or a typed reference text to a record by posting it to
' the attachments web API. The caller supplies district, user, year, app id and a list of
' attachment parameters. Load builds the file-type and document-type dropdowns from these and
' applies saved form settings; it then either switches the labels to reference mode or opens the
' file picker at once. ImportFile stores the chosen file's bytes in _holdbytearray and a text copy
' in _holdFileString, txtURL_TextChanged fills the same string in reference mode, and
' EnableDisableFields enables saving only while that string is non-blank. SaveData checks the
' inputs, builds the upload request from the fields and the selected document-type row, and on
' success raises AttachmentAdded and closes.
Imports LorroZo.TELTANORNetBase

Public Class frmUploadFileQuick
    ''' <summary>
    ''' Created in the Load event, so it is Nothing for any code that runs before Load.
    ''' </summary>
    Private _SSManager As TELTANORNetBase.TELTANORStatusStripManager
    Private _InitialLoad As Boolean = False
    Private _Mode As ConstantsAndStructures.TELTANOREnumerations.DATA_FORM_MODE
    Private Shared mySocket As TELTANORNetBase.TELTANORSocketProxy
    ''' <summary>
    ''' Holds the picked file as text (one character per byte) or the typed reference. Only whether
    ''' it is blank is read, by EnableDisableFields, to decide if saving is allowed.
    ''' </summary>
    Private _holdFileString As String = ""
    Private _FileNumber As String = ""
    Private _District As String = ""
    Private _DistrictName As String = ""
    Private _Year As String = ""
    Private _User As String = ""
    Private _AppID As String = ""
    ''' <summary>
    ''' Raw bytes of the last file read by ImportFile. SaveData sends them unchanged unless the form
    ''' is in reference mode.
    ''' </summary>
    Private _holdbytearray As Byte()
    ''' <summary>
    ''' One entry per document type the caller allows. LoadDropdowns turns each recognised DocType
    ''' into a cboDocType row carrying its DocRef and DocSize, and the first entry sets the initial
    ''' selection.
    ''' </summary>
    Private _addattchparms As List(Of ModGlobal.AttachmemtParms)
    ''' <summary>
    ''' Set only by the second constructor. Load, LoadDropdowns, EnableDisableFields and SaveData
    ''' all branch on it, so it must be fixed before the form loads.
    ''' </summary>
    Private _URLMode As Boolean = False
    Private Shared holdDBError As String = ""
    Private Shared hadDBError As Boolean = False


    ''' <summary>
    ''' Raised only after the web API accepts the upload, just before the form closes.
    ''' </summary>
    Public Event AttachmentAdded()

    ''' <summary>
    ''' Only stores the caller's context; dropdowns and the file picker wait for the Load event. The
    ''' parameter list is kept by reference, so the caller's list is what LoadDropdowns reads.
    ''' </summary>
    Public Sub New(ByVal pDistrict As String, ByVal pDistrictName As String,
                    ByVal pUser As String, ByVal pYear As String, pAppID As String, ByVal pAttachmemtParms As List(Of ModGlobal.AttachmemtParms))
        InitializeComponent()

        Me.Icon = TELTANORGlobal.GetTELTANORIcon("icoGLAPPLICATION24")

        _District = pDistrict

        _Year = pYear

        _AppID = pAppID
        _addattchparms = pAttachmemtParms
        _DistrictName = pDistrictName
        _User = pUser
    End Sub
    ''' <summary>
    ''' Reference-mode overload: chains to the other constructor, then sets _URLMode, which Load
    ''' reads to show the URL box instead of opening the file picker.
    ''' </summary>
    Public Sub New(ByVal pDistrict As String, ByVal pDistrictName As String,
                  ByVal pUser As String, ByVal pYear As String, pAppID As String, ByVal pAttachmemtParms As List(Of ModGlobal.AttachmemtParms), ByVal pURLMode As Boolean)

        Me.New(pDistrict, pDistrictName, pUser, pYear, pAppID, pAttachmemtParms)
        _URLMode = pURLMode

    End Sub

#Region "Properties"

    Public Property Mode() As ConstantsAndStructures.TELTANOREnumerations.DATA_FORM_MODE
        Get
            Return _Mode
        End Get
        Set(ByVal value As ConstantsAndStructures.TELTANOREnumerations.DATA_FORM_MODE)
            _Mode = value
            ' Before Load creates _SSManager it is Nothing, so this call throws and the empty
            ' catch swallows it. The mode is still stored, and Load applies it when it sets up the
            ' strips.
            Try
                _SSManager.SetUpStatusStrips(True, True, True, True, False, True, True, True, True, ConstantsAndStructures.TELTANOREnumerations.TELTANORStatusStripMode.Standard, Mode)
            Catch ex As Exception

            End Try
            ' Runs whenever _InitialLoad is False, so each Mode change re-derives the save and
            ' import menu state.
            If _InitialLoad = False Then
                EnableDisableFields()
            End If

        End Set
    End Property

#End Region

    ''' <summary>
    ''' The order matters. The dropdowns must be bound before the reference branch selects URL and
    ''' before ImportFile selects a type from the extension, and _SSManager must exist before the
    ''' status strip is touched.
    ''' </summary>
    Private Sub frmUploadFileQuick_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetupIcons()
        LoadDropdowns()
        Call setupFormCaption()
        _SSManager = New TELTANORNetBase.TELTANORStatusStripManager(Me)
        _SSManager.SetUpStatusStrips(True, True, True, True, False, True, True, True, True, ConstantsAndStructures.TELTANOREnumerations.TELTANORStatusStripMode.Standard, Mode)
        LoadSettings()
        EnableDisableFields()
        ' In reference mode the file-type list holds only the URL row, so selecting it fixes the
        ' type. Otherwise the file picker opens at once so the user starts from a file.
        If _URLMode = True Then
            lblFile.Text = "Reference :"
            lblType.Text = "Reference Type:"
            lblFileName.Visible = False
            txtURL.Visible = True
            cboFileType.SelectedValue = "URL"
        Else
            txtURL.Visible = False
            lblFileName.Visible = True
            ImportFile()

        End If
    End Sub
    Private Sub frmUploadFileQuick_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Runs on every close, including the close that follows a successful upload.
        SaveSettings()

    End Sub
    Private Sub tsbSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbSave.Click, mnuSave.Click
        SaveData()
    End Sub

    Private Sub tsmImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuImport.Click, tsbImport.Click
        ' ImportFile first clears the previous file's text, so cancelling the picker here leaves
        ' save disabled.
        ImportFile()
    End Sub

    Private Sub tsmClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClose.Click, tsbClose.Click
        ' Closing goes through FormClosing, so settings are saved on this path too.
        Close()
    End Sub

    Private Sub txtURL_TextChanged(sender As Object, e As EventArgs) Handles txtURL.TextChanged
        ' Typed text fills the same string a picked file would, so the save buttons enable as soon
        ' as the box holds non-blank text.
        _holdFileString = txtURL.Text
        EnableDisableFields()
    End Sub

    ''' <summary>
    ''' Builds two local DataTables and binds them to the combo boxes. Each half has its own empty
    ''' catch, so a failure in one still lets the other bind.
    ''' </summary>
    Private Sub LoadDropdowns()

        Try
            Dim _table As New DataTable("holdDataSet")
            _table.Columns.Add("Value", Type.GetType("System.String"))
            _table.Columns.Add("Description", Type.GetType("System.String"))
            Dim _row As DataRow
            ' Reference mode offers only URL. File mode offers a blank row plus the extensions the
            ' picker filter accepts.
            If _URLMode Then

                _row = _table.NewRow()
                _row.Item("Value") = "URL"
                _row.Item("Description") = "URL"
                _table.Rows.Add(_row)
            Else
                _row = _table.NewRow()
                _row.Item("Value") = " "
                _row.Item("Description") = " "
                _table.Rows.Add(_row)
                _row = _table.NewRow()
                _row.Item("Value") = "PDF"
                _row.Item("Description") = "PDF"
                _table.Rows.Add(_row)
                _row = _table.NewRow()
                _row.Item("Value") = "JPG"
                _row.Item("Description") = "JPG"
                _table.Rows.Add(_row)
                _row = _table.NewRow()
                _row.Item("Value") = "XLS"
                _row.Item("Description") = "XLS"
                _table.Rows.Add(_row)
                _row = _table.NewRow()
                _row.Item("Value") = "XLSX"
                _row.Item("Description") = "XLSX"
                _table.Rows.Add(_row)
                _row = _table.NewRow()
                _row.Item("Value") = "DOC"
                _row.Item("Description") = "DOC"
                _table.Rows.Add(_row)
                _row = _table.NewRow()
                _row.Item("Value") = "DOCX"
                _row.Item("Description") = "DOCX"
                _table.Rows.Add(_row)
                _row = _table.NewRow()
                _row.Item("Value") = "TIF"
                _row.Item("Description") = "TIF"
                _table.Rows.Add(_row)
                _row = _table.NewRow()
                _row.Item("Value") = "TXT"
                _row.Item("Description") = "TXT"
                _table.Rows.Add(_row)

            End If
            With _table
                ' Binding a DataTable shows its DefaultView, so this sort is what the user sees.
                ' The blank row sorts before the letters and appears first.
                .DefaultView.Sort = String.Format("{0} {1}", "Description", " ASC")


            End With
            cboFileType.DataSource = _table
            cboFileType.DisplayMember = "Description"
            cboFileType.ValueMember = "Value"
            ' Starts on the blank row, so SaveData refuses until a type is set, normally by
            ' ImportFile from the extension. In reference mode there is no blank row, and Load
            ' then selects URL.
            cboFileType.SelectedValue = " "
        Catch ex As Exception

        End Try

        Try
            Dim _table As New DataTable("holdDataSet")
            _table.Columns.Add("Value", Type.GetType("System.String"))
            _table.Columns.Add("Description", Type.GetType("System.String"))
            _table.Columns.Add("RefNum", Type.GetType("System.String"))
            _table.Columns.Add("DocSize", Type.GetType("System.String"))


            ' A Nothing list throws here and the empty catch leaves cboDocType unbound. A DocType
            ' code not named in the Select Case adds no row.
            For Each attparam As ModGlobal.AttachmemtParms In _addattchparms


                ' Each known code adds one row whose Value is the code itself and whose RefNum and
                ' DocSize come from the same parameter; only Description differs. For example,
                ' DocType "PO", DocRef "1234" and DocSize "500" give the row PO / "PO  - Purchase
                ' Order" / 1234 / 500.
                Select Case attparam.DocType

                    Case "REQ"
                        Dim _row As DataRow
                        _row = _table.NewRow()
                        _row.Item("Value") = "REQ"
                        _row.Item("Description") = "REQ - Requisition"
                        _row.Item("RefNum") = attparam.DocRef
                        _row.Item("DocSize") = attparam.DocSize
                        _table.Rows.Add(_row)
                    Case "PO"
                        Dim _row As DataRow
                        _row = _table.NewRow()
                        _row.Item("Value") = "PO"
                        _row.Item("Description") = "PO  - Purchase Order"
                        _row.Item("RefNum") = attparam.DocRef
                        _row.Item("DocSize") = attparam.DocSize
                        _table.Rows.Add(_row)
                    Case "PM"
                        Dim _row As DataRow
                        _row = _table.NewRow()
                        _row.Item("Value") = "PM"
                        _row.Item("Description") = "PM  - Payment"
                        _row.Item("RefNum") = attparam.DocRef
                        _row.Item("DocSize") = attparam.DocSize
                        _table.Rows.Add(_row)
                    Case "PV"
                        Dim _row As DataRow
                        _row = _table.NewRow()
                        _row.Item("Value") = "PV"
                        _row.Item("Description") = "PV   - Pay Voucher"
                        _row.Item("RefNum") = attparam.DocRef
                        _row.Item("DocSize") = attparam.DocSize
                        _table.Rows.Add(_row)
                    Case "CM"
                        Dim _row As DataRow
                        _row = _table.NewRow()
                        _row.Item("Value") = "CM"
                        _row.Item("Description") = "CM - Credit Memos"
                        _row.Item("RefNum") = attparam.DocRef
                        _row.Item("DocSize") = attparam.DocSize
                        _table.Rows.Add(_row)

                    Case "LB"
                        Dim _row As DataRow
                        _row = _table.NewRow()
                        _row.Item("Value") = "LB"
                        _row.Item("Description") = "LB - Liabilities"
                        _row.Item("RefNum") = attparam.DocRef
                        _row.Item("DocSize") = attparam.DocSize
                        _table.Rows.Add(_row)
                    Case "CL"
                        Dim _row As DataRow
                        _row = _table.NewRow()
                        _row.Item("Value") = "CL"
                        _row.Item("Description") = "CL - Payables Payments"
                        _row.Item("RefNum") = attparam.DocRef
                        _row.Item("DocSize") = attparam.DocSize
                        _table.Rows.Add(_row)
                    Case "RC"
                        Dim _row As DataRow
                        _row = _table.NewRow()
                        _row.Item("Value") = "RC"
                        _row.Item("Description") = "RC - Revolving Cash"
                        _row.Item("RefNum") = attparam.DocRef
                        _row.Item("DocSize") = attparam.DocSize
                        _table.Rows.Add(_row)
                    Case "EP"
                        Dim _row As DataRow
                        _row = _table.NewRow()
                        _row.Item("Value") = "EP"
                        _row.Item("Description") = "EP - Set Up Payables"
                        _row.Item("RefNum") = attparam.DocRef
                        _row.Item("DocSize") = attparam.DocSize
                        _table.Rows.Add(_row)
                    Case "TC"
                        Dim _row As DataRow
                        _row = _table.NewRow()
                        _row.Item("Value") = "TC"
                        _row.Item("Description") = "TC - Travel Claims"
                        _row.Item("RefNum") = attparam.DocRef
                        _row.Item("DocSize") = attparam.DocSize
                        _table.Rows.Add(_row)
                    Case "BA"
                        Dim _row As DataRow
                        _row = _table.NewRow()
                        _row.Item("Value") = "BA"
                        _row.Item("Description") = "BA - AP Batch"
                        _row.Item("RefNum") = attparam.DocRef
                        _row.Item("DocSize") = attparam.DocSize
                        _table.Rows.Add(_row)
                    Case "CNTRCT"
                        Dim _row As DataRow
                        _row = _table.NewRow()
                        _row.Item("Value") = "CNTRCT"
                        _row.Item("Description") = "CNTRCT - Contract"
                        _row.Item("RefNum") = attparam.DocRef
                        _row.Item("DocSize") = attparam.DocSize
                        _table.Rows.Add(_row)
                    Case "OTHER"
                        Dim _row As DataRow
                        _row = _table.NewRow()
                        _row.Item("Value") = "OTHER"
                        _row.Item("Description") = "OTHER - Other"
                        _row.Item("RefNum") = attparam.DocRef
                        _row.Item("DocSize") = attparam.DocSize
                        _table.Rows.Add(_row)
                    Case "W9"
                        Dim _row As DataRow
                        _row = _table.NewRow()
                        _row.Item("Value") = "W9"
                        _row.Item("Description") = "W9 - W9"
                        _row.Item("RefNum") = attparam.DocRef
                        _row.Item("DocSize") = attparam.DocSize
                        _table.Rows.Add(_row)
                    Case "FA"
                        Dim _row As DataRow
                        _row = _table.NewRow()
                        _row.Item("Value") = "FA"
                        _row.Item("Description") = "FA - Fixed Assets"
                        _row.Item("RefNum") = attparam.DocRef
                        _row.Item("DocSize") = attparam.DocSize
                        _table.Rows.Add(_row)
                    Case "SA"
                        Dim _row As DataRow
                        _row = _table.NewRow()
                        _row.Item("Value") = "SA"
                        _row.Item("Description") = "SA - Adjustments"
                        _row.Item("RefNum") = attparam.DocRef
                        _row.Item("DocSize") = attparam.DocSize
                        _table.Rows.Add(_row)
                    Case "BI"
                        Dim _row As DataRow
                        _row = _table.NewRow()
                        _row.Item("Value") = "BI"
                        _row.Item("Description") = "BI - Back Issues"
                        _row.Item("RefNum") = attparam.DocRef
                        _row.Item("DocSize") = attparam.DocSize
                        _table.Rows.Add(_row)
                    Case "BO"
                        Dim _row As DataRow
                        _row = _table.NewRow()
                        _row.Item("Value") = "BO"
                        _row.Item("Description") = "BO - Backorders"
                        _row.Item("RefNum") = attparam.DocRef
                        _row.Item("DocSize") = attparam.DocSize
                        _table.Rows.Add(_row)

                    Case "CI"
                        Dim _row As DataRow
                        _row = _table.NewRow()
                        _row.Item("Value") = "CI"
                        _row.Item("Description") = "CI - Cancelled Issues"
                        _row.Item("RefNum") = attparam.DocRef
                        _row.Item("DocSize") = attparam.DocSize
                        _table.Rows.Add(_row)
                    Case "CR"
                        Dim _row As DataRow
                        _row = _table.NewRow()
                        _row.Item("Value") = "CR"
                        _row.Item("Description") = "CR - Credits"
                        _row.Item("RefNum") = attparam.DocRef
                        _row.Item("DocSize") = attparam.DocSize
                        _table.Rows.Add(_row)
                    Case "IS"
                        Dim _row As DataRow
                        _row = _table.NewRow()
                        _row.Item("Value") = "IS"
                        _row.Item("Description") = "IS - Issues"
                        _row.Item("RefNum") = attparam.DocRef
                        _row.Item("DocSize") = attparam.DocSize
                        _table.Rows.Add(_row)
                    Case "SO"
                        Dim _row As DataRow
                        _row = _table.NewRow()
                        _row.Item("Value") = "SO"
                        _row.Item("Description") = "SO - Orders"
                        _row.Item("RefNum") = attparam.DocRef
                        _row.Item("DocSize") = attparam.DocSize
                        _table.Rows.Add(_row)
                    Case "SR"
                        Dim _row As DataRow
                        _row = _table.NewRow()
                        _row.Item("Value") = "SR"
                        _row.Item("Description") = "SR - Receipts"
                        _row.Item("RefNum") = attparam.DocRef
                        _row.Item("DocSize") = attparam.DocSize
                        _table.Rows.Add(_row)
                    Case "SK"
                        Dim _row As DataRow
                        _row = _table.NewRow()
                        _row.Item("Value") = "SK"
                        _row.Item("Description") = "SK - Stock Items"
                        _row.Item("RefNum") = attparam.DocRef
                        _row.Item("DocSize") = attparam.DocSize
                        _table.Rows.Add(_row)
                    Case "DC"
                        Dim _row As DataRow
                        _row = _table.NewRow()
                        _row.Item("Value") = "DC"
                        _row.Item("Description") = "DC - Cash Deposits"
                        _row.Item("RefNum") = attparam.DocRef
                        _row.Item("DocSize") = attparam.DocSize
                        _table.Rows.Add(_row)
                    Case "JE"
                        Dim _row As DataRow
                        _row = _table.NewRow()
                        _row.Item("Value") = "JE"
                        _row.Item("Description") = "JE - Journal Entries"
                        _row.Item("RefNum") = attparam.DocRef
                        _row.Item("DocSize") = attparam.DocSize
                        _table.Rows.Add(_row)
                    Case "TF"
                        Dim _row As DataRow
                        _row = _table.NewRow()
                        _row.Item("Value") = "TF"
                        _row.Item("Description") = "TF - Cash XFers(TF)"
                        _row.Item("RefNum") = attparam.DocRef
                        _row.Item("DocSize") = attparam.DocSize
                        _table.Rows.Add(_row)
                    Case "TV"
                        Dim _row As DataRow
                        _row = _table.NewRow()
                        _row.Item("Value") = "TV"
                        _row.Item("Description") = "TV - Cash XFers(TV)"
                        _row.Item("RefNum") = attparam.DocRef
                        _row.Item("DocSize") = attparam.DocSize
                        _table.Rows.Add(_row)
                    Case "TP"
                        Dim _row As DataRow
                        _row = _table.NewRow()
                        _row.Item("Value") = "TP"
                        _row.Item("Description") = "TP - Payroll Transfers"
                        _row.Item("RefNum") = attparam.DocRef
                        _row.Item("DocSize") = attparam.DocSize
                        _table.Rows.Add(_row)
                    Case "TQ"
                        Dim _row As DataRow
                        _row = _table.NewRow()
                        _row.Item("Value") = "TQ"
                        _row.Item("Description") = "TQ - Payroll Transfers(X Fund)"
                        _row.Item("RefNum") = attparam.DocRef
                        _row.Item("DocSize") = attparam.DocSize
                        _table.Rows.Add(_row)
                    ' The numeric codes keep the code as Value but show an HR description.
                    Case "001001"
                        Dim _row As DataRow
                        _row = _table.NewRow()
                        _row.Item("Value") = "001001"
                        _row.Item("Description") = "HR - New Position"
                        _row.Item("RefNum") = attparam.DocRef
                        _row.Item("DocSize") = attparam.DocSize
                        _table.Rows.Add(_row)
                    Case "001002"
                        Dim _row As DataRow
                        _row = _table.NewRow()
                        _row.Item("Value") = "001002"
                        _row.Item("Description") = "HR - Replacement"
                        _row.Item("RefNum") = attparam.DocRef
                        _row.Item("DocSize") = attparam.DocSize
                        _table.Rows.Add(_row)
                    Case "001003"
                        Dim _row As DataRow
                        _row = _table.NewRow()
                        _row.Item("Value") = "001003"
                        _row.Item("Description") = "HR - Extra Time"
                        _row.Item("RefNum") = attparam.DocRef
                        _row.Item("DocSize") = attparam.DocSize
                        _table.Rows.Add(_row)

                End Select
            Next

            cboDocType.DataSource = _table
            cboDocType.DisplayMember = "Description"
            cboDocType.ValueMember = "Value"
            ' Preselects the first parameter's type. With an empty list this index throws after
            ' the table is already bound, and the catch leaves the combo without a forced
            ' selection.
            cboDocType.SelectedValue = _addattchparms(0).DocType

        Catch ex As Exception

        End Try

    End Sub
    Private Sub SaveSettings()
        SaveCustomSettings.SaveFormSettings(Me, "")
    End Sub

    Private Sub LoadSettings()
        ' Pairs with SaveSettings in FormClosing. It is called during Load after the status strip
        ' exists and before the fields are enabled.
        SaveCustomSettings.LoadFormSettings(Me, 626, 298, "")
    End Sub

    ''' <summary>
    ''' Validates the inputs, builds an upload request from the form state and posts it
    ''' synchronously. Finally re-enables the form on every path, including the early Exit Sub calls
    ''' inside the Try.
    ''' </summary>
    Private Sub SaveData()

        Try

            ' Any exception from control validation is swallowed, so the checks below run
            ' regardless.
            Me.ValidateChildren()
        Catch ex As Exception

        End Try
        Dim HoldAttachmentFile As Byte()
        Try
            ' No file-type row selected (SelectedValue is Nothing) counts as no file type.
            If cboFileType.SelectedValue Is Nothing OrElse cboFileType.SelectedValue.ToString.Trim = "" Then
                MsgBox("A file type must be selected.", MsgBoxStyle.OkOnly, "Upload File")
                Exit Sub
            End If
            ' Only whitespace counts as empty; the description is sent untrimmed.
            If txtDesc.Text.Trim = "" Then
                MsgBox("A description must be entered.", MsgBoxStyle.OkOnly, "Upload File")
                Exit Sub
            End If
            ' Disabled from here so the form cannot start a second upload while the blocking call
            ' runs.
            Enabled = False
            Dim pUploadData As New TELTANORNetRestClients.DTO.SysCtl.Attachments.AttachmentsUploadRequestQCCDto()

            pUploadData.AppId = _AppID
            pUploadData.Description = txtDesc.Text


            ' A district that is not numeric makes CInt throw; the outer catch shows the message
            ' and ends the save.
            pUploadData.DiNo = CInt(_District)
            ' Throws when cboDocType has no selection, for example when no parameter had a
            ' recognised DocType. The outer catch then reports it.
            pUploadData.DocType = cboDocType.SelectedValue.ToString
            ' The year passes through getFullYear and then CInt; a non-numeric result throws into
            ' the outer catch.
            pUploadData.YrNo = CInt(getFullYear(_Year))
            pUploadData.FileType = cboFileType.SelectedValue.ToString
            pUploadData.PermissionUser = _User
            ' Key is the RefNum of the selected doc-type row, which is the DocRef the caller
            ' supplied for that type.
            Dim selectedItemView As DataRowView = TryCast(cboDocType.SelectedItem, DataRowView)
            If selectedItemView IsNot Nothing Then
                pUploadData.Key = selectedItemView("RefNum").ToString()

            End If
            ' Files send the bytes read by ImportFile; reference mode replaces them below.
            pUploadData.AttachmentFile = _holdbytearray
            If _URLMode Then
                ' The URL text is encoded in the machine's default code page, the one Change
                ' Reference reads it back with, and the loop below drops any zero bytes. For
                ' plain ASCII this is one byte per character: "ab" gives 61 62.
                pUploadData.AttachmentFile = System.Text.Encoding.Default.GetBytes(txtURL.Text)
                ' Starts as a one-element array, so the result is never empty. Text with no
                ' non-zero bytes sends a single zero byte; otherwise index 0 is overwritten by the
                ' first kept byte.
                ReDim Preserve HoldAttachmentFile(0)
                Dim i As Integer = 0
                For x As Integer = 0 To pUploadData.AttachmentFile.Length - 1
                    ' Comparing a Byte with Nothing compares it with 0, so this test drops every
                    ' zero byte wherever it falls.
                    If Not pUploadData.AttachmentFile(x) = Nothing Then
                        ' Grows the array by one element for each kept byte, copying it each time.
                        ReDim Preserve HoldAttachmentFile(i)
                        HoldAttachmentFile(i) = pUploadData.AttachmentFile(x)
                        i = i + 1
                    End If
                Next
                pUploadData.AttachmentFile = HoldAttachmentFile
            End If

            Dim rejectReason = ""
            Dim uploadResponse As TELTANORNetRestClients.DTO.SysCtl.Attachments.AttachmentsUploadDto = Nothing
            Dim webSyncCalls As New TELTANORNetRestClients.WebApiSyncCalls(Of TELTANORNetRestClients.DTO.SysCtl.Attachments.AttachmentsUploadDto)()
            ' Success raises AttachmentAdded before Close, so handlers run while the form is still
            ' open. Failure keeps the form and its inputs and shows whatever rejectReason holds
            ' after the call.
            If webSyncCalls.AddSingleRecord("/Attachments/UploadAttachmentDataQCC", uploadResponse, rejectReason, pUploadData) Then
                RaiseEvent AttachmentAdded()
                Enabled = True
                Close()
            Else
                Enabled = True

                MsgBox(rejectReason, MsgBoxStyle.OkOnly, "Upload Attachment")
            End If
        Catch ex As Exception
            ' Any exception, such as a failed number conversion or a missing doc type, is shown
            ' and the form stays open. Finally still re-enables it.
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Upload Attachment")
            Exit Sub
        Finally
            Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Clears the file state first, so a cancelled or rejected pick leaves nothing to save. For a
    ''' file within the size limit it stores the bytes, selects the file type from the extension and
    ''' fills the description with the bare file name.
    ''' </summary>
    Private Sub ImportFile()

        Try
            lblFile.Text = "File :"
            lblFileName.Text = ""
            lblType.Text = "Document Type:"
            ' Clearing this disables saving until a file is accepted below.
            _holdFileString = ""

            With OpenFileDialog1
                .CheckFileExists = True
                .ShowReadOnly = False
                .Multiselect = False
                ' Accepts the same extensions that cboFileType lists, so the extension found below
                ' normally matches a row.
                .Filter =
                    "Select File|*.DOC;*.DOCX;*.JPG;*.PDF;*.TIF;*.TXT;*.XLS;*.XLSX"
                .FilterIndex = 2
                .FileName = ""
                If .ShowDialog = DialogResult.OK Then
                    Dim inputFile As System.IO.Stream
                    inputFile = .OpenFile
                    Dim selectedItemView As DataRowView = TryCast(cboDocType.SelectedItem, DataRowView)
                    Dim holdmaxsize As Integer = 0


                    ' The size limit is the DocSize of the selected doc-type row. With no selected
                    ' row it stays 0, so any non-empty file is rejected.
                    If Not selectedItemView Is Nothing Then

                        holdmaxsize = Convert.ToInt32(selectedItemView("DocSize").ToString())

                    End If
                    ' DocSize is taken as KiB: a DocSize of 500 allows up to 512000 bytes and
                    ' refuses a 512001-byte file. Exit Try skips the rest but still reaches
                    ' EnableDisableFields, which leaves save disabled.
                    If inputFile.Length > holdmaxsize * 1024 Then
                        MsgBox("The file length exceeds the maximum allowed size.", MsgBoxStyle.OkOnly, "Upload Attachment")
                        inputFile.Close()
                        Exit Try

                    End If
                    ' The upper bound is Length - 1, which gives exactly Length bytes for the
                    ' single Read call.
                    Dim bytearray(CInt(inputFile.Length - 1)) As Byte
                    inputFile.Read(bytearray, 0, CInt(inputFile.Length))
                    inputFile.Close()
                    _holdbytearray = bytearray
                    ' The string is used only for the non-blank test that enables saving.
                    _holdFileString = ByteArrayToString(bytearray)
                    Dim selectedPath As String = ""
                    selectedPath = .FileName
                    lblFileName.Text = .FileName

                    Dim fileExtension As String
                    ' Worked example: for "C:\docs\report.pdf" the last dot is at index 14, so
                    ' place is 15. Mid starts at position 16 and takes 18 - 15 = 3 characters,
                    ' giving "pdf", and "PDF" matches a cboFileType row.
                    Dim place As Integer = selectedPath.LastIndexOf(".") + 1
                    fileExtension = Mid(selectedPath, (place + 1), Len(selectedPath) - place).Trim()
                    cboFileType.SelectedValue = fileExtension.ToUpper
                    ' Same path: the last backslash is at index 7, so slashPlace is 8. Mid starts
                    ' at position 9 and takes 10 characters, giving "report.pdf" as the
                    ' description.
                    Dim slashPlace As Integer = selectedPath.LastIndexOf("\") + 1
                    Dim fileName As String
                    fileName = Mid(selectedPath, (slashPlace + 1), Len(selectedPath) - slashPlace).Trim()
                    txtDesc.Text = fileName
                End If

            End With

        Catch ex As Exception

        End Try

        EnableDisableFields()
    End Sub

    ''' <summary>
    ''' Maps each byte to one character with Chr, so the string is as long as the array. Its only
    ''' use here is the non-blank test, where a file made only of whitespace bytes still counts as
    ''' blank.
    ''' </summary>
    Private Shared Function ByteArrayToString(ByVal byteArray As Byte()) As String

        Try

            Dim _ByteArrayLength As Integer = byteArray.Length
            If byteArray Is Nothing Then
                Return New String(Space(1), _ByteArrayLength)
            End If
            Dim sb As New Text.StringBuilder()


            For Each b As Byte In byteArray

                sb.Append(Chr(b))

            Next
            Return sb.ToString()

        Catch ex As Exception
            ' Shows the failure and then rethrows it as an ApplicationException. ImportFile's
            ' empty catch absorbs that, and save stays disabled because _holdFileString is still
            ' blank.
            MsgBox("Error in ByteArrayToString.  Class>BDEVOL and structure>D_ACCOUNT.  message>" & ex.Message.ToString & "<stacktrace>" & ex.StackTrace.ToString)
            Throw New System.ApplicationException("Error in " + "ByteArrayToString" + ".  Class>BDEVOL and structure>" + "D_ACCOUNT.  " + "message>" + ex.Message.ToString + "<stacktrace>" + ex.StackTrace.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Writes a message to this form's status strip through the shared TELTANORStatusStripManager
    ''' method.
    ''' </summary>
    Private Sub DisplayStatus(ByVal msg As String)
        TELTANORStatusStripManager.setStatusMessage(Me, msg)
    End Sub

    ''' <summary>
    ''' Save is enabled only while _holdFileString is non-blank, that is after an accepted file or
    ''' non-blank reference text. Reference mode also hides import and relabels save. Called after
    ''' each change to that string.
    ''' </summary>
    Private Sub EnableDisableFields()
        If _holdFileString.Trim = "" Then
            mnuSave.Enabled = False
            tsbSave.Enabled = False
        Else
            mnuSave.Enabled = True
            tsbSave.Enabled = True

        End If
        If _URLMode Then
            mnuImport.Visible = False
            tsbImport.Visible = False
            mnuSave.Text = "Attach Reference"
            tsbSave.Text = "Attach Reference"
        Else
            mnuImport.Visible = True
            tsbImport.Visible = True
            mnuSave.Text = "Upload File"
            tsbSave.Text = "Upload File"
        End If

    End Sub

    ''' <summary>
    ''' The menu and the toolbar use the same icon for import, save and close, so a change to one
    ''' should be matched in the other.
    ''' </summary>
    Private Sub SetupIcons()
        mnuClose.ToolTipText = "Close this Form"
        mnuClose.Image = TELTANORGlobal.GetTELTANORIcon("icoEXITS24").ToBitmap
        mnuImport.ToolTipText = "Select File to Upload"
        mnuImport.Image = TELTANORGlobal.GetTELTANORIcon("icoQUICKADD24").ToBitmap
        mnuSave.ToolTipText = "Upload File"
        mnuSave.Image = TELTANORGlobal.GetTELTANORIcon("icoDISJ24").ToBitmap

        tsbImport.ToolTipText = "Select File to Upload"
        tsbImport.Image = TELTANORGlobal.GetTELTANORIcon("icoQUICKADD24").ToBitmap
        tsbClose.ToolTipText = "Close [F12]"
        tsbClose.Image = TELTANORGlobal.GetTELTANORIcon("icoEXITS24").ToBitmap
        tsbSave.ToolTipText = "Upload File [F9]"
        tsbSave.Image = TELTANORGlobal.GetTELTANORIcon("icoDISJ24").ToBitmap

    End Sub

    Private Sub setupFormCaption()
        Try
            ' The district number comes from TELTANORClass.UserDiNo, not from the constructor's
            ' district. If building the caption throws, the catch retries with "NO NAME" in place
            ' of the district name.
            CoreRoutines.SetupFormCaption(Me, "Create Attachment", TELTANORClass.UserDiNo & " - " & _DistrictName, "TELTANOR/OASIS")
        Catch ex As Exception
            CoreRoutines.SetupFormCaption(Me, "Create Attachment", TELTANORClass.UserDiNo & " - " & "NO NAME", "TELTANOR/OASIS")
        End Try

    End Sub

    ''' <summary>
    ''' Shows or hides the status-strip progress bar and sets its value in either case. It needs
    ''' _SSManager, so it works only after Load.
    ''' </summary>
    Private Sub UpdateProgressBar(ByVal Percent As Integer, ByVal ProgressBarOn As Boolean)
        If ProgressBarOn = True Then
            _SSManager.ProgressbarPanel.Visible = True
        Else
            _SSManager.ProgressbarPanel.Visible = False
        End If
        _SSManager.ProgressbarPanel.Value = Percent
    End Sub

End Class
