Imports System.Globalization

Namespace TELTANORNetBase

    Public Class CoreRoutines

        ''' <summary>
        ''' A two-digit year as four digits, by the Gregorian calendar's two-digit year window
        ''' ("25" gives "2025", "95" gives "1995"); a four-digit year stays as it is. Text that is
        ''' not a number throws.
        ''' </summary>
        Public Shared Function getFullYear(ByVal value As String) As String
            Return New GregorianCalendar().ToFourDigitYear(Integer.Parse(value.Trim, CultureInfo.InvariantCulture)).ToString(CultureInfo.InvariantCulture)
        End Function

        ''' <summary>The form's title from its three parts: what it is, the district, the system.</summary>
        Public Shared Sub SetupFormCaption(ByVal theForm As Form, ByVal title As String, ByVal district As String, ByVal systemName As String)
            theForm.Text = title & " - " & district & " - " & systemName
        End Sub

    End Class

End Namespace
