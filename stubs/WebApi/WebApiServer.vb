' Stand-in for the Web API server: the routes LorroZo calls below /api, served by an HttpListener
' on 127.0.0.1, with attachments and notes kept in memory (a fresh instance is empty) and the
' security rows read from a text file (DiNo|User|UserSecId|Parm) at each request.
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json
Imports TELTANORNetRestClients.DTO.HRSPay.Hrrq
Imports TELTANORNetRestClients.DTO.SysCtl.Attachments
Imports TELTANORNetRestClients.DTO.SysCtl.UserSecs

''' <summary>
''' Serves one request at a time on a background thread that Start begins: Handle splits the raw URL
''' into unescaped segments and a query map, Route picks a handler by method, area, action and
''' segment count, and the result's type picks the reply: Nothing an empty body, bytes an octet
''' stream, PlainText plain text, anything else JSON. ApiError sets its own status, an unreadable
''' JSON body gives 400 and other exceptions 500, all as plain text. The attachment and note lists
''' and the next document id change only under _lock. The X-User header is saved as an attachment's
''' last viewer and a note's author.
''' </summary>
Public Class WebApiServer

    ''' <summary>An error reply: its status and plain-text message.</summary>
    Private Class ApiError
        Inherits Exception

        Public ReadOnly Status As Integer

        Public Sub New(status As Integer, message As String)
            MyBase.New(message)
            Me.Status = status
        End Sub
    End Class

    Private Class StoredAttachment
        Public DocId As Integer
        Public AppId As String
        Public DiNo As Integer
        Public YrNo As Integer
        Public DocType As String
        Public DocKey As String
        Public FileType As String
        Public Description As String
        Public Data As Byte()
        Public DocDate As String
        Public UploadDate As String
        Public ViewCount As Integer
        Public RemUserId As String
        Public LastViewDate As String
        Public LastViewTime As String
        Public Deleted As Boolean
    End Class

    Private Class StoredNoteLine
        Public District As String
        Public KeyType As String
        Public KeyValue As String
        Public OdoNo As Integer
        Public AuditTime As Date
        Public AuditId As String
        Public Text As String
    End Class

    Private ReadOnly _port As Integer
    Private ReadOnly _securityFile As String
    Private ReadOnly _lock As New Object
    Private ReadOnly _attachments As New List(Of StoredAttachment)
    Private ReadOnly _noteLines As New List(Of StoredNoteLine)
    Private _nextDocId As Integer = 1
    Private _listener As HttpListener
    Private _thread As Thread

    Public Sub New(port As Integer, securityFile As String)
        _port = port
        _securityFile = securityFile
    End Sub

    Public Sub Start()
        _listener = New HttpListener()
        _listener.Prefixes.Add("http://127.0.0.1:" & _port & "/api/")
        _listener.Start()
        _thread = New Thread(AddressOf Serve)
        _thread.IsBackground = True
        _thread.Start()
    End Sub

    Public Sub [Stop]()
        Dim listener = _listener
        _listener = Nothing
        If listener IsNot Nothing Then
            Try
                listener.Stop()
                listener.Close()
            Catch
            End Try
        End If
    End Sub

    Private Sub Serve()
        Dim listener = _listener
        Do While listener IsNot Nothing AndAlso listener.IsListening
            Dim context As HttpListenerContext
            Try
                context = listener.GetContext()
            Catch
                Exit Do ' stopped
            End Try
            Try
                Handle(context)
            Catch
                ' a broken connection: go on with the next request
            End Try
        Loop
    End Sub

    ' ---- Dispatch ----

    ''' <summary>A reply sent as plain text rather than JSON.</summary>
    Private Class PlainText
        Public ReadOnly Text As String

        Public Sub New(text As String)
            Me.Text = text
        End Sub
    End Class

    Private Sub Handle(context As HttpListenerContext)
        Dim request = context.Request
        Dim status As Integer = 200
        Dim contentType As String = "application/json; charset=utf-8"
        Dim body As Byte()
        Try
            Dim path As String = request.RawUrl
            Dim query As String = ""
            Dim mark As Integer = path.IndexOf("?"c)
            If mark >= 0 Then
                query = path.Substring(mark + 1)
                path = path.Substring(0, mark)
            End If
            If Not path.StartsWith("/api/", StringComparison.OrdinalIgnoreCase) Then
                Throw New ApiError(404, "No route " & request.HttpMethod & " " & path)
            End If
            Dim segments As String() = path.Substring(5).Split("/"c).Select(Function(s) Uri.UnescapeDataString(s)).ToArray()
            Dim user As String = If(request.Headers("X-User"), "")
            Dim result As Object = Route(request.HttpMethod.ToUpperInvariant(), segments, ParseQuery(query), request, user)
            If result Is Nothing Then
                body = New Byte() {}
            ElseIf TypeOf result Is Byte() Then
                body = CType(result, Byte())
                contentType = "application/octet-stream"
            ElseIf TypeOf result Is PlainText Then
                body = Encoding.UTF8.GetBytes(CType(result, PlainText).Text)
                contentType = "text/plain; charset=utf-8"
            Else
                body = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(result))
            End If
        Catch ex As ApiError
            status = ex.Status
            contentType = "text/plain; charset=utf-8"
            body = Encoding.UTF8.GetBytes(ex.Message)
        Catch ex As JsonException
            status = 400
            contentType = "text/plain; charset=utf-8"
            body = Encoding.UTF8.GetBytes("The body is not valid JSON: " & ex.Message)
        Catch ex As Exception
            status = 500
            contentType = "text/plain; charset=utf-8"
            body = Encoding.UTF8.GetBytes("Server error: " & ex.Message)
        End Try
        Dim response = context.Response
        response.StatusCode = status
        response.ContentType = contentType
        response.ContentLength64 = body.Length
        response.OutputStream.Write(body, 0, body.Length)
        response.OutputStream.Close()
    End Sub

    Private Function Route(method As String, s As String(), query As Dictionary(Of String, String),
                           request As HttpListenerRequest, user As String) As Object
        Dim area As String = s(0).ToLowerInvariant()
        Dim action As String = If(s.Length > 1, s(1).ToLowerInvariant(), "")

        If area = "attachments" Then
            If method = "GET" AndAlso action = "getattachmentslist" AndAlso s.Length = 2 Then Return GetAttachmentsList(query)
            If method = "POST" AndAlso action = "uploadattachmentdataqcc" AndAlso s.Length = 2 Then
                Return Upload(ReadBody(Of AttachmentsUploadRequestQCCDto)(request))
            End If
            If method = "GET" AndAlso action = "retrieveattachmentdata" AndAlso s.Length = 4 Then Return Retrieve(ParseId(s(2)), s(3), user)
            If method = "PUT" AndAlso action = "updatedescriptionattachmentdataqcc" AndAlso s.Length = 2 Then
                Return UpdateDescription(ReadBody(Of AttachmentsDescDto)(request))
            End If
            If method = "PUT" AndAlso action = "updateurldescriptionqccasync" AndAlso s.Length = 2 Then
                Return UpdateUrl(ReadBody(Of AttachmentsURLChangeDto)(request))
            End If
            If method = "DELETE" AndAlso action = "deleteattachmentdata" AndAlso s.Length = 5 Then Return Delete(ParseId(s(2)), s(3), s(4))
            If method = "PUT" AndAlso action = "undeleteattachmentdataqcc" AndAlso s.Length = 2 Then
                Return Undelete(ReadBody(Of AttachmentsDataRequestDto)(request))
            End If
        ElseIf area = "usersecs" Then
            If method = "GET" AndAlso action = "readsecurity" AndAlso s.Length = 2 Then Return ReadSecurity(query)
        ElseIf area = "hrrqhrtext" AndAlso s.Length = 4 Then
            If method = "GET" Then Return GetNotes(s(1), s(2), s(3))
            If method = "POST" Then Return AddNote(s(1), s(2), s(3), ReadBody(Of HRRQHrTextForCreationDto)(request), user)
        End If
        Throw New ApiError(404, "No route " & method & " /api/" & String.Join("/", s))
    End Function

    ' ---- Attachments ----

    Private Function GetAttachmentsList(query As Dictionary(Of String, String)) As List(Of AttachmentsListDto)
        Dim appId As String = QueryText(query, "AppId")
        Dim diNo As Integer = QueryNumber(query, "DiNo")
        Dim yrNo As Integer = QueryNumber(query, "YrNo")
        Dim docType As String = QueryText(query, "DocType")
        Dim key As String = QueryText(query, "Key")
        SyncLock _lock
            Return _attachments.Where(Function(a) SameText(a.AppId, appId) AndAlso a.DiNo = diNo AndAlso a.YrNo = yrNo AndAlso
                                                  SameText(a.DocType, docType) AndAlso SameText(a.DocKey, key)) _
                               .OrderBy(Function(a) a.DocId).Select(Function(a) ToDto(a)).ToList()
        End SyncLock
    End Function

    Private Function Upload(dto As AttachmentsUploadRequestQCCDto) As AttachmentsListDto
        If dto Is Nothing Then Throw New ApiError(400, "The upload has no body")
        If String.IsNullOrWhiteSpace(dto.Description) Then Throw New ApiError(400, "The attachment has no description")
        If dto.AttachmentFile Is Nothing OrElse dto.AttachmentFile.Length = 0 Then Throw New ApiError(400, "The attachment has no data")
        Dim data As Byte() = dto.AttachmentFile
        If If(dto.FileType, "").Trim().ToUpperInvariant() = "URL" Then data = InternetShortcut(data)
        Dim today As String = Date.Now.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture)
        SyncLock _lock
            Dim a As New StoredAttachment With {
                .DocId = _nextDocId, .AppId = If(dto.AppId, ""), .DiNo = dto.DiNo, .YrNo = dto.YrNo,
                .DocType = If(dto.DocType, ""), .DocKey = If(dto.Key, ""), .FileType = If(dto.FileType, ""),
                .Description = dto.Description, .Data = data, .DocDate = today, .UploadDate = today,
                .ViewCount = 0, .RemUserId = "", .LastViewDate = "", .LastViewTime = "", .Deleted = False}
            _nextDocId += 1
            _attachments.Add(a)
            Return ToDto(a)
        End SyncLock
    End Function

    Private Function Retrieve(docId As Integer, docKey As String, user As String) As Byte()
        Dim now As Date = Date.Now
        SyncLock _lock
            Dim a = Find(docId, docKey)
            a.ViewCount += 1
            a.RemUserId = user
            a.LastViewDate = now.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture)
            a.LastViewTime = now.ToString("HH:mm:ss", CultureInfo.InvariantCulture)
            Return a.Data
        End SyncLock
    End Function

    Private Function UpdateDescription(dto As AttachmentsDescDto) As AttachmentsListDto
        If dto Is Nothing Then Throw New ApiError(400, "The change has no body")
        SyncLock _lock
            Dim a = Find(dto.DocId, Nothing)
            If String.IsNullOrWhiteSpace(dto.Description) Then Throw New ApiError(400, "The description is blank")
            a.Description = dto.Description
            Return ToDto(a)
        End SyncLock
    End Function

    Private Function UpdateUrl(dto As AttachmentsURLChangeDto) As AttachmentsListDto
        If dto Is Nothing Then Throw New ApiError(400, "The change has no body")
        SyncLock _lock
            Dim a = Find(dto.DocId, Nothing)
            If String.IsNullOrWhiteSpace(dto.Description) Then Throw New ApiError(400, "The description is blank")
            If String.IsNullOrWhiteSpace(dto.Reference) Then Throw New ApiError(400, "The URL is blank")
            a.Description = dto.Description
            a.Data = InternetShortcut(Encoding.UTF8.GetBytes(dto.Reference))
            Return ToDto(a)
        End SyncLock
    End Function

    Private Function Delete(docId As Integer, docKey As String, suFlag As String) As String
        SyncLock _lock
            Dim a = Find(docId, docKey)
            If Not a.Deleted Then
                a.Deleted = True
                Return "Attachment " & docId & " marked deleted"
            End If
            If If(suFlag, "").Trim().ToUpperInvariant() <> "Y" Then Throw New ApiError(400, "Attachment " & docId & " is already deleted")
            _attachments.Remove(a)
            Return "Attachment " & docId & " removed"
        End SyncLock
    End Function

    Private Function Undelete(dto As AttachmentsDataRequestDto) As AttachmentsListDto
        If dto Is Nothing Then Throw New ApiError(400, "The undelete has no body")
        SyncLock _lock
            Dim a = Find(dto.DocId, dto.DocKey)
            a.Deleted = False
            Return ToDto(a)
        End SyncLock
    End Function

    ''' <summary>The attachment with this id (and this key, unless the key is empty); 404 if none. Call under the lock.</summary>
    Private Function Find(docId As Integer, docKey As String) As StoredAttachment
        Dim a = _attachments.FirstOrDefault(Function(x) x.DocId = docId)
        If a Is Nothing Then Throw New ApiError(404, "Attachment " & docId & " not found")
        If Not String.IsNullOrEmpty(docKey) AndAlso Not SameText(a.DocKey, docKey) Then
            Throw New ApiError(404, "Attachment " & docId & " with key " & docKey & " not found")
        End If
        Return a
    End Function

    Private Shared Function ToDto(a As StoredAttachment) As AttachmentsListDto
        Return New AttachmentsListDto With {
            .DocType = a.DocType, .DocId = a.DocId, .DocDate = a.DocDate, .DocKey = a.DocKey,
            .Description = a.Description, .FileType = a.FileType, .UploadDate = a.UploadDate,
            .ViewCount = a.ViewCount, .RemUserId = a.RemUserId, .LastViewDate = a.LastViewDate,
            .LastViewTime = a.LastViewTime, .DiNo = a.DiNo, .DeletedFlag = If(a.Deleted, "Y", "N")}
    End Function

    ''' <summary>An Internet Shortcut file: "[InternetShortcut]" CRLF "URL=" and the address.</summary>
    Private Shared Function InternetShortcut(address As Byte()) As Byte()
        Dim head As Byte() = Encoding.ASCII.GetBytes("[InternetShortcut]" & vbCrLf & "URL=")
        Return head.Concat(address).ToArray()
    End Function

    ' ---- User security ----

    Private Function ReadSecurity(query As Dictionary(Of String, String)) As List(Of UserSecDto)
        Dim diNo As Integer = QueryNumber(query, "DiNo")
        Dim user As String = QueryText(query, "UserSecId").Trim()
        If user = "" Then Throw New ApiError(400, "UserSecId (the user) is missing")
        If Not File.Exists(_securityFile) Then Throw New ApiError(404, "Security file " & _securityFile & " not found")
        Dim rows As New List(Of UserSecDto)
        For Each line As String In File.ReadAllLines(_securityFile)
            If line.Trim() = "" OrElse line.TrimStart().StartsWith("#") Then Continue For
            Dim parts As String() = line.Split(New Char() {"|"c}, 4)
            If parts.Length < 4 Then Continue For
            Dim rowDiNo As Integer
            If Not Integer.TryParse(parts(0).Trim(), rowDiNo) OrElse rowDiNo <> diNo Then Continue For
            If Not SameText(parts(1), user) Then Continue For
            rows.Add(New UserSecDto With {.UserSecId = parts(2).Trim(), .UserSecParm = parts(3)})
        Next
        Return rows
    End Function

    ' ---- HR notes ----

    Private Function GetNotes(district As String, type As String, ref As String) As List(Of HRRQHrTextRequestsDto)
        district = DistrictKey(district)
        SyncLock _lock
            Return _noteLines.Where(Function(n) n.District = district AndAlso SameText(n.KeyType, type) AndAlso SameText(n.KeyValue, ref)) _
                             .OrderBy(Function(n) n.OdoNo) _
                             .Select(Function(n) New HRRQHrTextRequestsDto With {
                                 .OdoNo = n.OdoNo, .KeyValue = ref, .KeyType = type, .AuditDate = n.AuditTime.Date,
                                 .AuditTime = n.AuditTime, .AuditId = n.AuditId, .Text = n.Text}).ToList()
        End SyncLock
    End Function

    Private Function AddNote(district As String, type As String, ref As String, dto As HRRQHrTextForCreationDto, user As String) As PlainText
        If dto Is Nothing OrElse dto.Text Is Nothing OrElse dto.Text.Count = 0 Then Throw New ApiError(400, "The note has no text lines")
        district = DistrictKey(district)
        Dim now As Date = Date.Now
        SyncLock _lock
            Dim sameKey = _noteLines.Where(Function(n) n.District = district AndAlso SameText(n.KeyType, type) AndAlso SameText(n.KeyValue, ref)).ToList()
            Dim odoNo As Integer = If(sameKey.Count = 0, 0, sameKey.Max(Function(n) n.OdoNo)) + 1
            For Each text As String In dto.Text
                _noteLines.Add(New StoredNoteLine With {.District = district, .KeyType = type, .KeyValue = ref, .OdoNo = odoNo,
                                                        .AuditTime = now, .AuditId = user, .Text = If(text, "")})
            Next
            Return New PlainText("Note " & odoNo & " added with " & dto.Text.Count & " lines")
        End SyncLock
    End Function

    ''' <summary>The district as a key: a number without leading zeros, else the trimmed text.</summary>
    Private Shared Function DistrictKey(district As String) As String
        Dim n As Integer
        If Integer.TryParse(district.Trim(), n) Then Return n.ToString(CultureInfo.InvariantCulture)
        Return district.Trim().ToUpperInvariant()
    End Function

    ' ---- Helpers ----

    ''' <summary>Equal after trimming, ignoring case (as the database compares codes and keys).</summary>
    Private Shared Function SameText(a As String, b As String) As Boolean
        Return String.Equals(If(a, "").Trim(), If(b, "").Trim(), StringComparison.OrdinalIgnoreCase)
    End Function

    Private Shared Function ParseQuery(query As String) As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each pair As String In query.Split("&"c)
            If pair = "" Then Continue For
            Dim eq As Integer = pair.IndexOf("="c)
            Dim name As String = If(eq < 0, pair, pair.Substring(0, eq))
            Dim value As String = If(eq < 0, "", pair.Substring(eq + 1))
            result(Unescape(name)) = Unescape(value)
        Next
        Return result
    End Function

    Private Shared Function Unescape(text As String) As String
        Return Uri.UnescapeDataString(text.Replace("+", " "))
    End Function

    Private Shared Function QueryText(query As Dictionary(Of String, String), name As String) As String
        Dim value As String = Nothing
        If query.TryGetValue(name, value) Then Return value
        Return ""
    End Function

    Private Shared Function QueryNumber(query As Dictionary(Of String, String), name As String) As Integer
        Dim n As Integer
        If Not Integer.TryParse(QueryText(query, name).Trim(), n) Then Throw New ApiError(400, name & " is missing or not a number")
        Return n
    End Function

    Private Shared Function ParseId(text As String) As Integer
        Dim n As Integer
        If Not Integer.TryParse(text.Trim(), n) Then Throw New ApiError(400, "DocId " & text & " is not a number")
        Return n
    End Function

    Private Shared Function ReadBody(Of T)(request As HttpListenerRequest) As T
        Using reader As New StreamReader(request.InputStream, Encoding.UTF8)
            Return JsonConvert.DeserializeObject(Of T)(reader.ReadToEnd())
        End Using
    End Function

End Class
