Imports System.IO

Namespace TELTANORNetBase

    Public Class TELTANORGlobal

        Private Shared _PathDataQCCUser As String =
            Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TELTANOR", "QCCUser")

        ''' <summary>
        ''' The user's data folder (settings, and the temp folder that attachments are opened from);
        ''' it and its temp folder are made when missing.
        ''' </summary>
        Public Shared Property TELTANORPathDataQCCUser As String
            Get
                Directory.CreateDirectory(Path.Combine(_PathDataQCCUser, "temp"))
                Return _PathDataQCCUser
            End Get
            Set(value As String)
                _PathDataQCCUser = value
            End Set
        End Property

        ''' <summary>The icon of that name, from the icons built into this library.</summary>
        Public Shared Function GetTELTANORIcon(ByVal iconName As String) As Icon
            Using stream As Stream = GetType(TELTANORGlobal).Assembly.GetManifestResourceStream("LorroZo." & iconName & ".ico")
                Return New Icon(stream)
            End Using
        End Function

    End Class

End Namespace
