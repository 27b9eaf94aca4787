Namespace TELTANORNetBase

    ''' <summary>
    ''' The socket link to the older server. The forms only declare it and its two types for their
    ''' database-return handlers; every call now goes to the Web API.
    ''' </summary>
    Public Class TELTANORSocketProxy

        Public Class MessageHeaderNET
        End Class

        Public Class ServerRequestStatus
        End Class

    End Class

    ''' <summary>The PDF reader that frmAttachments declares; attachments open in the desktop's own viewer.</summary>
    Public Class QSSPDFReader
    End Class

End Namespace
