Imports System.Drawing.Drawing2D

Namespace GUI.Controls

    ''' <summary>The forms' label, with the border settings the designers give.</summary>
    Public Class TELTANORLabel
        Inherits Label

        Public Property BorderColor As Color
        Public Property BorderDashStyle As DashStyle
        Public Property BorderWidth As Single
        Public Property OnFocusForeColor As Color
        Public Property WillDrawBorder As Boolean

    End Class

    ''' <summary>A grid column that shows the bound date.</summary>
    Public Class TELTANORDateTimePicker2Column
        Inherits DataGridViewTextBoxColumn

        Public Sub New()
            DefaultCellStyle.Format = "d"
        End Sub

    End Class

End Namespace
