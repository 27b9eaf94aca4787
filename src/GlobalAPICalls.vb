' Exposes the logged-on district number as a string or an integer and prepares the shared REST
' client. It checks the configured API base URL, lets a debugging session switch to a local
' instance, and passes the URL with the user name to Globals.GlobalAPICalls.SetBaseUrl. The
' private constructor means only the shared members are used.
Imports TELTANORNetRestClients

Public Class GlobalAPICalls


    Private Sub New()
    End Sub
    Public Shared Function GetLogonDistrict() As String
        Return TELTANORNetBase.TELTANORClass.UserDiNo
    End Function

    Public Shared Function GetLogonDistrictAsInteger() As Integer
        ' Convert.ToInt32 yields 0 for a null string and throws for non-numeric text.
        Return Convert.ToInt32(TELTANORNetBase.TELTANORClass.UserDiNo)
    End Function

    Public Shared Function GetDistrictAsInteger(diNo As String) As Integer
        Return Convert.ToInt32(diNo)
    End Function

    Public Shared Sub InitializeAutoMapper()

    End Sub

    Public Shared Function InitializeRestClientBaseUrl() As Boolean

        Dim trimUrl As String = Trim(TELTANORNetBase.TELTANORClass.WEBAPIURL)
        ' Trim turns a null setting into an empty string. An unset, default or "not set" URL
        ' therefore fails here before any client call is made.
        If trimUrl.Length < 1 Or trimUrl.ToLower = "https://webapi-ms.example/api" Or trimUrl.ToLower = "not set" Then
            MessageBox.Show("Failed login to the API, Please contact your IT staff if you feel this is an error.  " & vbCrLf & "WEBAPIURL: " & trimUrl)
            Return False
        End If
        If System.Diagnostics.Debugger.IsAttached Then
            Dim answer = MessageBox.Show("Connect to local WebAPI instance?", "Web API", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If answer = DialogResult.Yes Then
                trimUrl = "https://localhost:5443/api"
            End If
        End If

        Try
            Globals.GlobalAPICalls.SetBaseUrl(trimUrl, TELTANORNetBase.TELTANORClass.UserName)
        Catch ex As Exception
            MessageBox.Show("Failed login to the API, Please contact your IT staff if you feel this is an error. " & vbCrLf & vbCrLf & "Exception: " & ex.Message)
            Return False
        End Try

        Return True

    End Function
End Class
