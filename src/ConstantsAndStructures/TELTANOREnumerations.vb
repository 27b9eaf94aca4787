Namespace ConstantsAndStructures

    ''' <summary>
    ''' The enumerations the forms and controls share. Where the files use several names for one
    ''' thing, the later names are equal to the first.
    ''' </summary>
    Public Class TELTANOREnumerations

        ''' <summary>How a form is opened: View (0) makes it read-only.</summary>
        Public Enum DATA_FORM_MODE
            View = 0
            Edit = 1
        End Enum

        Public Enum TELTANORStatusStripMode
            None = 0
            Standard = 1
            QSSSS_Display = Standard
            lblMesage = 2
        End Enum

        Public Enum TELTANORCaptionlabelPosition
            Left = 0
            CaptionToLeft = Left
            QSSCAP_Top = 1
            lblAboveTextBoxCentered = QSSCAP_Top
        End Enum

        Public Enum TELTANORTextSpec
            AllCharacters = 0
            Any = AllCharacters
            QSSTEXT_Unrestricted = AllCharacters
            upperandlower = AllCharacters
        End Enum

        Public Enum TELTANORControlGrowToFitSpecs
            None = 0
            QSSCGTF_NoGrowFit = None
        End Enum

    End Class

End Namespace
