Namespace GUI.Controls

    ''' <summary>The forms' text box: Editable False makes it read-only.</summary>
    Public Class TELTANORTextBox
        Inherits TextBox

        ' Settings the designers give; the box keeps them as they are set.
        Public Property AllowNegativeNumbers As Boolean
        ''' <summary>
        ''' No member of this class reads these settings. EnforceUpperCase, MoneyPrecision and the
        ''' clipboard flags do not by themselves change what the box accepts.
        ''' </summary>
        Public Property AssociateLabel As Label
        Public Property AssociateLabelAutoSize As Boolean
        Public Property AssociateLabelHighlightOnFocus As Boolean
        Public Property AssociateLabelPadding As Integer
        Public Property AssociateLabelPosition As ConstantsAndStructures.TELTANOREnumerations.TELTANORCaptionlabelPosition
        Public Property AssociateLabelText As String
        Public Property BackColorOnFocus As Color
        Public Property BackColorOnUnEditable As Color
        Public Property ChangeBackColorOnFocus As Boolean
        Public Property ContentSpec As ConstantsAndStructures.TELTANOREnumerations.TELTANORTextSpec
        Public Property EnforceLowerCase As Boolean
        Public Property EnforceNormalCase As Boolean
        Public Property EnforceUpperCase As Boolean
        Public Property HasAssociateLabel As Boolean
        Public Property MoneyPrecision As Integer
        Public Property StripTabsAndNewlinesFromClipboardText As Boolean
        Public Property StripTabsFromClipboardText As Boolean

        ''' <summary>
        ''' Editable is the inverse of ReadOnly, unlike the combo box, which maps it to Enabled. A
        ''' text box that is not editable can still take focus, and its text can still be selected
        ''' and copied.
        ''' </summary>
        Public Property Editable As Boolean
            Get
                Return Not [ReadOnly]
            End Get
            Set(value As Boolean)
                ' ReadOnly defaults to False, so a new box reports Editable True. Setting ReadOnly
                ' directly is reflected in Editable.
                [ReadOnly] = Not value
            End Set
        End Property

    End Class

End Namespace
