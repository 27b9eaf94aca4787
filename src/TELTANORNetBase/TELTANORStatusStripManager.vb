Namespace TELTANORNetBase

    ''' <summary>
    ''' The status strip at the foot of a form: a message panel that shows the form's messages and
    ''' a progress bar panel, hidden until a form shows it.
    ''' </summary>
    Public Class TELTANORStatusStripManager

        Private Const StripName As String = "ssTELTANORStatus"
        Private Const MessagePanelName As String = "tslTELTANORMessage"
        Private ReadOnly _Form As Form

        Public Property MessagePanel As ToolStripStatusLabel
        Public Property ProgressbarPanel As ToolStripProgressBar

        Public Sub New(ByVal theForm As Form)
            _Form = theForm
        End Sub

        ''' <summary>
        ''' Puts the strip on the form (once; a later call reuses it). The first two flags show the
        ''' message panel and make the progress bar panel; the other flags, the strip mode and the
        ''' form mode are taken as the callers give them and change nothing here.
        ''' </summary>
        Public Sub SetUpStatusStrips(ByVal showMessage As Boolean, ByVal withProgressBar As Boolean,
                                     ByVal showUser As Boolean, ByVal showDistrict As Boolean, ByVal showYear As Boolean,
                                     ByVal showDate As Boolean, ByVal showTime As Boolean, ByVal showCaps As Boolean, ByVal showNum As Boolean,
                                     ByVal stripMode As ConstantsAndStructures.TELTANOREnumerations.TELTANORStatusStripMode,
                                     ByVal formMode As ConstantsAndStructures.TELTANOREnumerations.DATA_FORM_MODE)
            Dim strip As StatusStrip = FindStrip(_Form)
            If strip Is Nothing Then
                strip = New StatusStrip With {.Name = StripName}
                MessagePanel = New ToolStripStatusLabel With {.Name = MessagePanelName, .Spring = True, .TextAlign = ContentAlignment.MiddleLeft}
                ProgressbarPanel = New ToolStripProgressBar With {.Visible = False}
                strip.Items.AddRange(New ToolStripItem() {MessagePanel, ProgressbarPanel})
                _Form.Controls.Add(strip)
            End If
            MessagePanel.Visible = showMessage
            ProgressbarPanel.Enabled = withProgressBar
        End Sub

        ''' <summary>Shows the message in the message panel of the form's status strip.</summary>
        Public Shared Sub setStatusMessage(ByVal theForm As Form, ByVal message As String)
            Dim strip As StatusStrip = FindStrip(theForm)
            If strip IsNot Nothing Then strip.Items(MessagePanelName).Text = message
        End Sub

        Private Shared Function FindStrip(ByVal theForm As Form) As StatusStrip
            Return CType(theForm.Controls.Find(StripName, False).FirstOrDefault, StatusStrip)
        End Function

    End Class

End Namespace
