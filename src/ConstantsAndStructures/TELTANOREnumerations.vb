Namespace ConstantsAndStructures

    ''' <summary>
    ''' The enumerations the forms and controls share.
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
            Message = 2
        End Enum

        Public Enum TELTANORCaptionlabelPosition
            Left = 0
            Top = 1
        End Enum

        Public Enum TELTANORTextSpec
            AllCharacters = 0
        End Enum

        Public Enum TELTANORControlGrowToFitSpecs
            None = 0
        End Enum

    End Class

End Namespace
