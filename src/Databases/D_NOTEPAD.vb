Namespace Databases.GLDSYS

    ''' <summary>One note line of the GLDSYS note pad, as frmNotes.LoadGrid reads it.</summary>
    Public Structure D_NOTEPAD
        Public NtglText As String
        Public NtglAuditDate As Date
        ''' <summary>The time as the number HHMMSSCC.</summary>
        Public NtglAuditTime As Integer
        Public NtglAuditId As String
        Public NtglSeqNo As Integer
    End Structure

End Namespace
