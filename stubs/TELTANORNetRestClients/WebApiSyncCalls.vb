' Stand-in for the synchronous Web API calls of the maker's REST client library
' TELTANORNetRestClients: real HTTP to the base URL set by Globals.GlobalAPICalls.SetBaseUrl,
' bodies and replies as JSON (Newtonsoft.Json), the caller's user name in the X-User header.
' Each call returns True on success; on an error status or a failed connection it returns False
' with the server's message (or the exception's) in the error argument.
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Text
Imports Newtonsoft.Json

Namespace TELTANORNetRestClients.Globals

    Public Class GlobalAPICalls

        Friend Shared BaseUrl As String = ""
        Friend Shared UserName As String = ""

        ''' <summary>Where the calls go (e.g. http://127.0.0.1:5080/api) and who makes them.</summary>
        Public Shared Sub SetBaseUrl(ByVal url As String, ByVal user As String)
            Dim checkedUrl As New Uri(url.TrimEnd("/"c))
            BaseUrl = checkedUrl.ToString.TrimEnd("/"c)
            UserName = user
        End Sub

    End Class

End Namespace

Namespace TELTANORNetRestClients

    Public Class WebApiSyncCalls(Of T)

        ''' <summary>GET route with the query object's public properties as the query string.</summary>
        Public Function GetListFromQuery(ByVal route As String, ByRef result As List(Of T), ByRef errorMessage As String, ByVal query As Object) As Boolean
            Dim parts As New List(Of String)
            For Each prop As PropertyInfo In query.GetType.GetProperties()
                Dim value As Object = prop.GetValue(query)
                If value IsNot Nothing Then
                    parts.Add(prop.Name & "=" & Uri.EscapeDataString(Convert.ToString(value)))
                End If
            Next
            Return GetListOfRecords(route & "?" & String.Join("&", parts), result, errorMessage)
        End Function

        ''' <summary>GET route: a JSON list.</summary>
        Public Function GetListOfRecords(ByVal route As String, ByRef result As List(Of T), ByRef errorMessage As String) As Boolean
            Dim reply As Byte() = Nothing
            If Not Send("GET", route, Nothing, reply, errorMessage) Then Return False
            result = JsonConvert.DeserializeObject(Of List(Of T))(Encoding.UTF8.GetString(reply))
            Return True
        End Function

        ''' <summary>GET route: the reply's bytes as they are.</summary>
        Public Function GetSingleRecordAsByteArray(ByVal route As String, ByRef result As Byte(), ByRef errorMessage As String) As Boolean
            Return Send("GET", route, Nothing, result, errorMessage)
        End Function

        ''' <summary>POST route with the body as JSON.</summary>
        Public Function AddSingleRecord(ByVal route As String, ByRef result As T, ByRef errorMessage As String, ByVal body As Object) As Boolean
            Return SendAndRead("POST", route, body, result, errorMessage)
        End Function

        Public Function AddSingleRecord(Of TBody)(ByVal route As String, ByRef result As T, ByRef errorMessage As String, ByVal body As TBody) As Boolean
            Return SendAndRead("POST", route, body, result, errorMessage)
        End Function

        ''' <summary>PUT route with the body as JSON.</summary>
        Public Function UpDateSingleRecord(ByVal route As String, ByRef result As T, ByRef errorMessage As String, ByVal body As Object) As Boolean
            Return SendAndRead("PUT", route, body, result, errorMessage)
        End Function

        ''' <summary>DELETE route.</summary>
        Public Function DeleteSingleRecord(ByVal route As String, ByRef errorMessage As String) As Boolean
            Return Send("DELETE", route, Nothing, Nothing, errorMessage)
        End Function

        Private Function SendAndRead(ByVal method As String, ByVal route As String, ByVal body As Object, ByRef result As T, ByRef errorMessage As String) As Boolean
            Dim reply As Byte() = Nothing
            If Not Send(method, route, Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(body)), reply, errorMessage) Then Return False
            Dim text As String = Encoding.UTF8.GetString(reply)
            If GetType(T) Is GetType(String) AndAlso Not text.StartsWith("""") Then
                result = CType(CObj(text), T)
            ElseIf text.Length > 0 Then
                result = JsonConvert.DeserializeObject(Of T)(text)
            End If
            Return True
        End Function

        Private Shared Function Send(ByVal method As String, ByVal route As String, ByVal body As Byte(), ByRef reply As Byte(), ByRef errorMessage As String) As Boolean
            Try
                Dim request = CType(WebRequest.Create(Globals.GlobalAPICalls.BaseUrl & route), HttpWebRequest)
                request.Method = method
                request.Headers("X-User") = Globals.GlobalAPICalls.UserName
                If body IsNot Nothing Then
                    request.ContentType = "application/json"
                    Using stream = request.GetRequestStream()
                        stream.Write(body, 0, body.Length)
                    End Using
                End If
                Using response = request.GetResponse()
                    reply = ReadAll(response)
                End Using
                Return True
            Catch ex As WebException When ex.Response IsNot Nothing
                Using response = ex.Response
                    errorMessage = Encoding.UTF8.GetString(ReadAll(response))
                End Using
            Catch ex As Exception
                errorMessage = ex.Message
            End Try
            Return False
        End Function

        Private Shared Function ReadAll(ByVal response As WebResponse) As Byte()
            Using stream = response.GetResponseStream(), memory As New MemoryStream()
                stream.CopyTo(memory)
                Return memory.ToArray()
            End Using
        End Function

    End Class

End Namespace
