Namespace TELTANORNetBase

    ''' <summary>
    ''' The log-in values that the calling program sets before it opens a dialog.
    ''' </summary>
    Public Class TELTANORClass
        ''' <summary>The Web API's base address, e.g. http://127.0.0.1:5080/api.</summary>
        Public Shared Property WEBAPIURL As String = ""
        Public Shared Property UserName As String = ""
        ''' <summary>The user's name on the server: the security rows are read under it.</summary>
        Public Shared Property ServerUserName As String = ""
        ''' <summary>The log-on district as text, e.g. "01".</summary>
        Public Shared Property UserDiNo As String = ""
        Public Shared Property UserYear As String = ""
    End Class

End Namespace
