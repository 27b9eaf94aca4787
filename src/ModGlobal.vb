' Fetches attachment lists from the web API into one DataTable, and opens a single attachment on
' the local machine. GetAttachmentList sends one list query per AttachmemtParms entry and appends
' every returned item as a row of string columns, so results for several document types and
' references end up in the same table. DisplaySelectedFile downloads an attachment's bytes and
' writes them to the user's temp folder, naming the file from the document id and file type. It
' then launches the file through Process.Start or the Win32 ShellExecuteA declared here.
Imports System.Data.SqlClient
Imports System.IO

Public Module ModGlobal
    Public Declare Function ShellExecuteA Lib "shell32.dll" (ByVal hWnd As IntPtr, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As IntPtr
    ''' <summary>
    ''' Holds the document type and reference for one attachment lookup; GetAttachmentList reads
    ''' only DocType and DocRef.
    ''' </summary>
    Public Class AttachmemtParms
        Public DocType As String
        Public DocRef As String
        Public DocSize As Integer
        Public DocSecurityFlag As String
        Public SuperUserFlag As Boolean
    End Class
    ''' <summary>
    ''' Delegates to the core routine and turns any exception into Nothing.
    ''' </summary>
    Friend Function getFullYear(value As String) As String
        Try
            Return TELTANORNetBase.CoreRoutines.getFullYear(value)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' An empty attchparms list yields an empty table that still has all its columns defined.
    ''' </summary>
    Public Function GetAttachmentList(ByVal userid As String, ByVal intDiNo As Integer, ByVal intYear As Integer, ByVal attchparms As List(Of AttachmemtParms), ByVal strholdDocAPP As String) As DataTable
        Call GlobalAPICalls.InitializeRestClientBaseUrl()

        Dim dtAttchList As New DataTable("dtAttachments")
        With dtAttchList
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
        For Each attparam As AttachmemtParms In attchparms
            Dim objRestSearch As New TELTANORNetRestClients.DTO.SysCtl.Attachments.AttachmentsListRequestDto
            objRestSearch.AppId = strholdDocAPP
            objRestSearch.DiNo = intDiNo
            objRestSearch.User = userid
            objRestSearch.DocType = attparam.DocType
            objRestSearch.Key = attparam.DocRef
            ' If getFullYear fails it returns Nothing, which CInt converts to 0.
            objRestSearch.YrNo = CInt(getFullYear(CStr(intYear)))
            Dim strErrorMessage = ""
            Dim lstResult As List(Of TELTANORNetRestClients.DTO.SysCtl.Attachments.AttachmentsListDto) = Nothing
            Dim webApi As New TELTANORNetRestClients.WebApiSyncCalls(Of TELTANORNetRestClients.DTO.SysCtl.Attachments.AttachmentsListDto)
            ' A failed call leaves lstResult as Nothing, so that parameter entry adds no rows.
            webApi.GetListFromQuery("/Attachments/GetAttachmentsList", lstResult, strErrorMessage, objRestSearch)
            If lstResult IsNot Nothing Then
                For Each attdat In lstResult
                    Dim orow As DataRow = dtAttchList.NewRow
                    ' Only DocType is trimmed; every other value is stored as returned, converted
                    ' into the string columns.
                    orow.Item("gDocType") = attdat.DocType.Trim
                    orow.Item("gDocID") = attdat.DocId
                    orow.Item("gDocDate") = attdat.DocDate
                    orow.Item("gKey") = attdat.DocKey
                    orow.Item("gDescription") = attdat.Description
                    orow.Item("gFileType") = attdat.FileType
                    orow.Item("gUploadDate") = attdat.UploadDate
                    orow.Item("gTimesViewed") = attdat.ViewCount
                    orow.Item("gLastUser") = attdat.RemUserId
                    orow.Item("gLastUserDate") = attdat.LastViewDate
                    orow.Item("gLastUserTime") = attdat.LastViewTime
                    orow.Item("gDistrict") = attdat.DiNo
                    orow.Item("gDeleted") = attdat.DeletedFlag
                    dtAttchList.Rows.Add(orow)
                Next

            End If
        Next
        Return dtAttchList
    End Function
    Public Function DisplaySelectedFile(ByVal intHandle As IntPtr, docId As String, docKey As String, docType As String, fileType As String) As String

        Dim byteData As Byte() = Nothing
        Dim strerrmsg = ""

        Dim webApi As New TELTANORNetRestClients.WebApiSyncCalls(Of Byte())

        If webApi.GetSingleRecordAsByteArray($"/Attachments/RetrieveAttachmentData/{docId}/{docKey}", byteData, strerrmsg) Then
            ' tempDir is a full path with a trailing separator, so the prefix test below matches
            ' only files inside the temp folder or beneath it.
            Dim tempDir = Path.GetFullPath(TELTANORNetBase.TELTANORGlobal.TELTANORPathDataQCCUser & "\temp\")
            Dim fileName = TELTANORNetBase.TELTANORGlobal.TELTANORPathDataQCCUser & "\temp\" & docId & "." & fileType
            ' A docId or fileType that contains path segments could resolve outside the temp
            ' folder. Such names are refused and nothing is written.
            If Not Path.GetFullPath(fileName).StartsWith(tempDir, StringComparison.OrdinalIgnoreCase) Then
                Return Nothing
            End If
            ' An existing file with the same name is overwritten.
            File.WriteAllBytes(fileName, byteData)
            ' URL attachments are started through Process.Start, other types through
            ' ShellExecute; a failure of either is shown to the user.
            If fileType.Trim = "URL" Then
                Try
                    Process.Start(fileName)
                Catch ex As Exception
                    MsgBox(ex.Message, , "Attachments")
                End Try
            Else
                Dim RetVal As Integer
                ' ShellExecute returns a value above 32 on success, so 32 or less means the open
                ' failed; the final 1 shows the window normally.
                RetVal = ShellExecuteA(intHandle, "open", fileName, "", "", 1)
                If RetVal <= 32 Then MsgBox("The attachment could not be opened.", , "Attachments")
            End If
        Else
            ' When the bytes cannot be retrieved, the error text filled in by the download call is
            ' shown instead.
            MsgBox(strerrmsg, , "Attachments")
        End If

        Return Nothing
    End Function


End Module
