''' <summary>
''' A progress window that a caller positions, captions, updates and closes through its public
''' methods. CenterForm places it over another form by first subtracting that form's border size
''' from its width and height: an 800-wide form with a 784-wide client area and a 300-wide window
''' gives a left offset of (800-16-300)/2 = 242. Errors while centering, captioning or updating are
''' swallowed, so an out-of-range percent leaves both bar and label unchanged.
''' </summary>
Public Class frmProgress

    Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.Icon = LorroZo.TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoGLAPPLICATION24")
    End Sub

    Public Sub CenterForm(ByRef theForm As System.Windows.Forms.Form)
        Try

            Dim brdrW As Integer
            Dim brdrH As Integer
            Dim mLeft As Integer
            Dim mTop As Integer

            brdrW = theForm.Width - theForm.ClientSize.Width
            brdrH = theForm.Height - theForm.ClientSize.Height

            mLeft = Math.Round(((theForm.Width - (brdrW) - Me.Width) / 2), 0, MidpointRounding.AwayFromZero)
            mTop = Math.Round(((theForm.Height - (brdrH) - Me.Height) / 2), 0, MidpointRounding.AwayFromZero)

            Me.Left = theForm.Left + mLeft
            Me.Top = theForm.Top + mTop

        Catch ex As Exception
        End Try
    End Sub

    Public Sub SetFormCaption(ByVal Caption As String)
        Try
            Me.Text = Caption
        Catch ex As Exception

        End Try
    End Sub

    Public Sub UpdateStatusPercent(ByVal Percent As Integer)
        Try
            Me.ProgressBar1.Value = Percent
            Me.Percent.Text = Percent.ToString + "%"
        Catch ex As Exception

        End Try
    End Sub


    Public Sub CloseForm()
        Me.Close()
    End Sub
End Class
