' Stand-in for the DTO classes of the maker's REST client library TELTANORNetRestClients:
' only the members that LorroZo reads and sets. The Web API stand-in sends and reads them as JSON.

Namespace TELTANORNetRestClients.DTO.SysCtl.Attachments

    ''' <summary>The query of GET /Attachments/GetAttachmentsList.</summary>
    Public Class AttachmentsListRequestDto
        Public Property AppId As String
        Public Property DiNo As Integer
        Public Property YrNo As Integer
        Public Property User As String
        Public Property DocType As String
        Public Property Key As String
    End Class

    ''' <summary>One attachment of a record, as the list shows it.</summary>
    Public Class AttachmentsListDto
        Public Property DocType As String
        Public Property DocId As Integer
        Public Property DocDate As String
        Public Property DocKey As String
        Public Property Description As String
        Public Property FileType As String
        Public Property UploadDate As String
        Public Property ViewCount As Integer
        Public Property RemUserId As String
        Public Property LastViewDate As String
        Public Property LastViewTime As String
        Public Property DiNo As Integer
        Public Property DeletedFlag As String
    End Class

    ''' <summary>The body of PUT /Attachments/UndeleteAttachmentDataQCC.</summary>
    Public Class AttachmentsDataRequestDto
        Public Property DocId As Integer
        Public Property DocKey As String
        Public Property AuditId As String
    End Class

    ''' <summary>The body of POST /Attachments/UploadAttachmentDataQCC.</summary>
    Public Class AttachmentsUploadRequestQCCDto
        Public Property AppId As String
        Public Property DiNo As Integer
        Public Property YrNo As Integer
        Public Property DocType As String
        Public Property Key As String
        Public Property FileType As String
        Public Property Description As String
        Public Property PermissionUser As String
        Public Property AttachmentFile As Byte()
    End Class

    ''' <summary>The reply to an upload or a change; LorroZo reads none of its members.</summary>
    Public Class AttachmentsUploadDto
    End Class

    ''' <summary>The body of PUT /Attachments/UpdateURLDescriptionQCCAsync.</summary>
    Public Class AttachmentsURLChangeDto
        Public Property DocId As Integer
        Public Property Description As String
        Public Property Reference As String
    End Class

    ''' <summary>The body of PUT /Attachments/UpdateDescriptionAttachmentDataQCC.</summary>
    Public Class AttachmentsDescDto
        Public Property DocId As Integer
        Public Property Description As String
    End Class

End Namespace

Namespace TELTANORNetRestClients.DTO.SysCtl.UserSecs

    ''' <summary>The query of GET /UserSecs/ReadSecurity: the district and the user.</summary>
    Public Class UserSecRequestParmsDto
        Public Property DiNo As Integer
        Public Property UserSecId As String
    End Class

    ''' <summary>One security row of the user: its id (ATCHSU, ATTCHFS, ATTCHxx, ATTFSxx) and parameter.</summary>
    Public Class UserSecDto
        Public Property UserSecId As String
        Public Property UserSecParm As String
    End Class

End Namespace

Namespace TELTANORNetRestClients.DTO.HRSPay.Hrrq

    ''' <summary>One line of a note, as GET /HrrqHRText/{district}/{type}/{ref} sends it.</summary>
    Public Class HRRQHrTextRequestsDto
        Public Property OdoNo As Decimal
        Public Property KeyValue As String
        Public Property KeyType As String
        Public Property AuditDate As Date?
        Public Property AuditTime As Date?
        Public Property AuditId As String
        Public Property Text As String
    End Class

    ''' <summary>A new note: its lines.</summary>
    Public Class HRRQHrTextForCreationDto
        Public Property Text As List(Of String)
    End Class

End Namespace
