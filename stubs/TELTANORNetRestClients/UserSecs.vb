' Stand-in for the security parameter readers of the maker's REST client library
' TELTANORNetRestClients. Each reads the 60-character parameter of one security row.
'
' Layout of the parameter (positions are 1-based; the rest is blank):
'   ATCHSU   position 1     "Y": the user sees deleted attachments and may undelete them or
'                           delete them for good (the super user); anything else: not.
'   ATTCHxx  position 1     access to doc type xx: "N" none (Disabled), "V" view only,
'                           "F" full access (may upload, change and delete).
'   ATTFSxx  positions 1-6  the largest file of doc type xx in KB, digits (leading blanks or
'            (and ATTCHFS)  zeros allowed); no digits there gives 0.

Namespace TELTANORNetRestClients.UserSecs

    ''' <summary>The ATCHSU row: the attachments super user.</summary>
    Public Class ATCHSU
        Public Property CanSeeDeletedAttachments As Boolean

        Public Sub SetUsersec(ByVal parm As String)
            CanSeeDeletedAttachments = Mid(parm, 1, 1) = "Y"
        End Sub
    End Class

    ''' <summary>The ATTCHxx row: the user's access to one doc type.</summary>
    Public Class ATTCHXX
        Public Property Disabled As Boolean
        Public Property FullAccess As Boolean

        Public Sub SetUsersec(ByVal parm As String)
            Dim access As String = Mid(parm, 1, 1)
            Disabled = access = "N"
            FullAccess = access = "F"
        End Sub
    End Class

    ''' <summary>The ATTFSxx row (and ATTCHFS, the default): the largest file in KB.</summary>
    Public Class ATTFSXX
        Public Property MaxSize As Integer

        Public Sub SetUsersec(ByVal parm As String)
            Dim size As Integer = 0
            Integer.TryParse(Mid(parm, 1, 6).Trim, size)
            MaxSize = size
        End Sub
    End Class

End Namespace
