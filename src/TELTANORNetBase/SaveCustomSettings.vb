Imports System.IO

Namespace TELTANORNetBase

    ''' <summary>
    ''' Keeps each form's window position and size and each grid's column layout in the settings
    ''' file of the user's data folder, so they are back when the form opens next.
    ''' </summary>
    Public Module SaveCustomSettings

        Public Sub SaveFormSettings(ByVal theForm As Form, ByVal keySuffix As String)
            Dim bounds As Rectangle = If(theForm.WindowState = FormWindowState.Normal, theForm.Bounds, theForm.RestoreBounds)
            Dim settings As DataTable = QSSXDSProxy.ReadSettings()
            QSSXDSProxy.SetValue(settings, theForm.Name & keySuffix & ".Bounds",
                                 String.Join(",", bounds.Left, bounds.Top, bounds.Width, bounds.Height))
            QSSXDSProxy.UpdateSettings()
        End Sub

        ''' <summary>Puts back the saved position and size; with none saved, the form gets the default size.</summary>
        Public Sub LoadFormSettings(ByVal theForm As Form, ByVal defaultWidth As Integer, ByVal defaultHeight As Integer, ByVal keySuffix As String)
            Dim saved As String = QSSXDSProxy.GetValue(QSSXDSProxy.ReadSettings(), theForm.Name & keySuffix & ".Bounds")
            If saved Is Nothing Then
                theForm.Size = New Size(defaultWidth, defaultHeight)
            Else
                Dim parts() As String = saved.Split(","c)
                theForm.StartPosition = FormStartPosition.Manual
                theForm.Bounds = New Rectangle(CInt(parts(0)), CInt(parts(1)), CInt(parts(2)), CInt(parts(3)))
            End If
        End Sub

        Public Sub SaveGridSettings(ByVal grid As DataGridView, ByVal saveWidths As Boolean, ByVal saveOrder As Boolean, ByVal saveVisible As Boolean, ByVal gridKey As String)
            Dim settings As DataTable = QSSXDSProxy.ReadSettings()
            For Each column As DataGridViewColumn In grid.Columns
                Dim key As String = gridKey & "." & column.Name
                If saveWidths Then QSSXDSProxy.SetValue(settings, key & ".Width", CStr(column.Width))
                If saveOrder Then QSSXDSProxy.SetValue(settings, key & ".DisplayIndex", CStr(column.DisplayIndex))
                If saveVisible Then QSSXDSProxy.SetValue(settings, key & ".Visible", CStr(column.Visible))
            Next
            QSSXDSProxy.UpdateSettings()
        End Sub

        Public Sub LoadGridSettings(ByVal grid As DataGridView, ByVal loadWidths As Boolean, ByVal loadOrder As Boolean, ByVal loadVisible As Boolean, ByVal gridKey As String)
            Dim settings As DataTable = QSSXDSProxy.ReadSettings()
            Dim displayIndexes As New SortedList(Of Integer, DataGridViewColumn)
            For Each column As DataGridViewColumn In grid.Columns
                Dim key As String = gridKey & "." & column.Name
                Dim width As String = QSSXDSProxy.GetValue(settings, key & ".Width")
                Dim displayIndex As String = QSSXDSProxy.GetValue(settings, key & ".DisplayIndex")
                Dim visible As String = QSSXDSProxy.GetValue(settings, key & ".Visible")
                If loadWidths AndAlso width IsNot Nothing Then column.Width = CInt(width)
                If loadVisible AndAlso visible IsNot Nothing Then column.Visible = CBool(visible)
                If loadOrder AndAlso displayIndex IsNot Nothing Then displayIndexes(CInt(displayIndex)) = column
            Next
            ' Placed from the lowest index up, so each column lands where it was saved.
            For Each entry In displayIndexes
                If entry.Key < grid.Columns.Count Then entry.Value.DisplayIndex = entry.Key
            Next
        End Sub

    End Module

    ''' <summary>
    ''' The settings store: one table of keys and values, kept as an XML data set in the user's
    ''' data folder. Each read takes it from the file, so what another form or process saved is seen.
    ''' </summary>
    Public Class QSSXDSProxy

        Private Shared _Settings As DataTable

        Private Shared ReadOnly Property SettingsFile As String
            Get
                Return Path.Combine(TELTANORGlobal.TELTANORPathDataQCCUser, "TELTANORSettings.xml")
            End Get
        End Property

        Friend Shared Function ReadSettings() As DataTable
            _Settings = New DataTable("Setting")
            If File.Exists(SettingsFile) Then
                _Settings.ReadXml(SettingsFile)
            Else
                _Settings.Columns.Add("Key", GetType(String))
                _Settings.Columns.Add("Value", GetType(String))
            End If
            Return _Settings
        End Function

        Friend Shared Function GetValue(ByVal settings As DataTable, ByVal key As String) As String
            Dim found As DataRow = FindRow(settings, key)
            Return If(found Is Nothing, Nothing, CStr(found("Value")))
        End Function

        Friend Shared Sub SetValue(ByVal settings As DataTable, ByVal key As String, ByVal value As String)
            Dim found As DataRow = FindRow(settings, key)
            If found Is Nothing Then
                settings.Rows.Add(key, value)
            Else
                found("Value") = value
            End If
        End Sub

        Private Shared Function FindRow(ByVal settings As DataTable, ByVal key As String) As DataRow
            Return settings.Rows.Cast(Of DataRow).FirstOrDefault(Function(row) CStr(row("Key")) = key)
        End Function

        ''' <summary>Writes the settings last read and changed to the settings file.</summary>
        Public Shared Sub UpdateSettings()
            If _Settings IsNot Nothing Then _Settings.WriteXml(SettingsFile, XmlWriteMode.WriteSchema)
        End Sub

    End Class

End Namespace
