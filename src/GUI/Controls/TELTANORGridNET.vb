Imports System.IO
Imports System.Text

Namespace GUI.Controls

    ''' <summary>
    ''' The forms' grid: a DataGridView with calls by column and row number, fonts and row height
    ''' set as properties, and Grid Output (the shown columns and rows written to a file and opened).
    ''' </summary>
    Public Class TELTANORGridNET
        Inherits DataGridView

        Public Enum GridColumnType
            ReadOnlyText = 0
            TextBox_Click = 1
        End Enum

        ' Settings the designers give; the grid keeps them as they are set.
        Public Property AllowAddNew As Boolean
        Public Property AutoTabInReadOnlyCell As Boolean
        Public Property ChangeCellOnRightClick As Boolean
        Public Property ColumnType As GridColumnType
        Public Property GlobalGLDSYSDistrict As Object
        Public Property GridBold As Boolean
        Public Property GrowingCombo As Boolean
        Public Property HeaderBold As Boolean
        Public Property ImportAllowFixedLengthFile As Boolean
        Public Property ImportAppendData As Boolean
        Public Property ImportBypassRowsWithDuplicateData As Boolean
        Public Property ImportColumns As Integer
        Public Property ImportFileLocation As String
        Public Property ImportFixedLengthFileFilter As String
        Public Property ImportFixedLengthFileFilterCol As Integer
        Public Property ImportMaximumRows As Integer
        Public Property ImportProcessEveryAcctLine As Boolean
        Public Property ImportRemoveHeader As Boolean
        Public Property ImportReturnFixedLengthFileRow As Boolean
        Public Property InterceptTabs As Boolean
        Public Property JustCalculateNoOfPages As Boolean
        Public Property Persistence As Boolean
        Public Property PresetNewAccountClassColumnWithWildCards As Boolean
        Public Property ProcessBackTabKeyPressed As Boolean
        Public Property SmartCombo As Boolean
        Public Property WordWrap As Boolean

        ''' <summary>The folder that Grid Output writes its file to.</summary>
        Public Property FileSaveLocation As String = ""

        ''' <summary>Editable False makes the grid read-only.</summary>
        Public Property Editable As Boolean
            Get
                Return Not [ReadOnly]
            End Get
            Set(value As Boolean)
                [ReadOnly] = Not value
            End Set
        End Property

        Public Property GridFont As Font
            Get
                Return DefaultCellStyle.Font
            End Get
            Set(value As Font)
                DefaultCellStyle.Font = value
            End Set
        End Property

        Public Property HeaderFont As Font
            Get
                Return ColumnHeadersDefaultCellStyle.Font
            End Get
            Set(value As Font)
                ColumnHeadersDefaultCellStyle.Font = value
            End Set
        End Property

        ''' <summary>The height of the rows added from now on.</summary>
        Public Property RowHeight As Integer
            Get
                Return RowTemplate.Height
            End Get
            Set(value As Integer)
                RowTemplate.Height = value
            End Set
        End Property

        ''' <summary>A column bound by name after the data source is set reads its field from then on.</summary>
        Protected Overrides Sub OnColumnDataPropertyNameChanged(ByVal e As DataGridViewColumnEventArgs)
            MyBase.OnColumnDataPropertyNameChanged(e)
            If DataSource IsNot Nothing Then
                Dim source As Object = DataSource
                DataSource = Nothing
                DataSource = source
            End If
        End Sub

        ''' <summary>The current row's index, -1 with none.</summary>
        Public ReadOnly Property RowIndex As Integer
            Get
                Return GetCurrentRow()
            End Get
        End Property

        Public Function GetCurrentRow() As Integer
            Return If(CurrentCell Is Nothing, -1, CurrentCell.RowIndex)
        End Function

        Public Function GetCellValue(ByVal columnIndex As Integer, ByVal rowIndex As Integer) As Object
            Return Rows(rowIndex).Cells(columnIndex).Value
        End Function

        Public Sub SetCellValue(ByVal columnIndex As Integer, ByVal rowIndex As Integer, ByVal value As Object)
            Rows(rowIndex).Cells(columnIndex).Value = value
        End Sub

        Public Sub AddRow(Optional ByVal count As Integer = 1)
            Rows.Add(count)
        End Sub

        Public Sub ClearGrid()
            Rows.Clear()
        End Sub

        ''' <summary>
        ''' Grid Output: the visible columns, in the order shown, and the rows as shown, written as a
        ''' CSV file to FileSaveLocation and opened in the desktop's program for it.
        ''' </summary>
        Public Sub OutputGrid()
            Dim columns = Me.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).ToList
            Dim output As New StringBuilder
            output.Append(String.Join(",", columns.Select(Function(c) CsvField(c.HeaderText)))).Append(vbCrLf)
            For Each row As DataGridViewRow In Rows
                If row.Visible AndAlso Not row.IsNewRow Then
                    output.Append(String.Join(",", columns.Select(Function(c) CsvField(row.Cells(c.Index).FormattedValue)))).Append(vbCrLf)
                End If
            Next
            Dim fileName As String = Path.Combine(FileSaveLocation, If(Name = "", "GridOutput", Name) & "_" & DateTime.Now.ToString("yyyyMMddHHmmssfff") & ".csv")
            File.WriteAllText(fileName, output.ToString)
            ShellExecuteA(If(IsHandleCreated, Handle, IntPtr.Zero), "open", fileName, "", "", 1)
        End Sub

        Private Shared Function CsvField(ByVal value As Object) As String
            Return """" & Convert.ToString(value).Replace("""", """""") & """"
        End Function

    End Class

End Namespace
