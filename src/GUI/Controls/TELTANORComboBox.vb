Namespace GUI.Controls

    ''' <summary>The forms' combo box: Editable False locks the choice.</summary>
    Public Class TELTANORComboBox
        Inherits ComboBox

        ' Settings the designers give; the box keeps them as they are set.
        Public Property AssociateLabel As Label
        ''' <summary>
        ''' No member of this class reads these settings, so setting any of them changes nothing
        ''' about how the box looks or behaves.
        ''' </summary>
        Public Property AssociateLabelAutoSize As Boolean
        Public Property AssociateLabelHighlightOnFocus As Boolean
        Public Property AssociateLabelPadding As Integer
        Public Property AssociateLabelPosition As ConstantsAndStructures.TELTANOREnumerations.TELTANORCaptionlabelPosition
        Public Property AssociateLabelText As String
        Public Property BackColorOnUnEditable As Color
        Public Property GrowOnGotFocus As Boolean
        Public Property GrowToFit As ConstantsAndStructures.TELTANOREnumerations.TELTANORControlGrowToFitSpecs
        Public Property HasAssociateLabel As Boolean
        Public Property IsMasterFile As Boolean

        ''' <summary>
        ''' Editable is Enabled under another name. False disables the whole box, so the user cannot
        ''' focus it or open its list.
        ''' </summary>
        Public Property Editable As Boolean
            Get
                Return Enabled
            End Get
            Set(value As Boolean)
                ' Setting Enabled directly changes what Editable reports, since both share one
                ' value.
                Enabled = value
            End Set
        End Property

    End Class

End Namespace
