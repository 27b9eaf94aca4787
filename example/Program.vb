Imports System.Configuration
Imports LorroZo
Imports LorroZo.ConstantsAndStructures
Imports LorroZo.TELTANORNetBase

''' <summary>
''' Does the calling program's part: the log-in values from App.config, then by its arguments
'''   attachments APPID DISTRICTNAME DOCTYPE:DOCREF [DOCTYPE:DOCREF ...]   Manage Attachments
'''   notes TYPE REFERENCE [edit|view]                                     Edit Notes
''' </summary>
Module Program

    ''' <summary>
    ''' The five shared log-in values are set from App.config before the REST client starts and
    ''' before any form is made, because each form below is built from them.
    ''' </summary>
    Sub Main(ByVal args As String())
        TELTANORClass.WEBAPIURL = ConfigurationManager.AppSettings("WEBAPIURL")
        TELTANORClass.UserName = ConfigurationManager.AppSettings("UserName")
        TELTANORClass.ServerUserName = ConfigurationManager.AppSettings("ServerUserName")
        TELTANORClass.UserDiNo = ConfigurationManager.AppSettings("UserDiNo")
        TELTANORClass.UserYear = ConfigurationManager.AppSettings("UserYear")
        ' If the REST client cannot be initialised, Main returns without opening any form.
        If Not GlobalAPICalls.InitializeRestClientBaseUrl() Then Return
        Application.EnableVisualStyles()

        ' Four arguments is the least that works: the verb, APPID, DISTRICTNAME and at least one
        ' DOCTYPE:DOCREF pair, since the pairs start at args(3).
        If args.Length >= 4 AndAlso args(0) = "attachments" Then
            Dim parms As New List(Of AttachmemtParms)
            For Each pair As String In args.Skip(3)
                ' For example, "AP:INV001" gives DocType "AP" and DocRef "INV001". A pair with no
                ' colon has no parts(1) and throws, and text after a second colon is dropped.
                Dim parts() As String = pair.Split(":"c)
                parms.Add(New AttachmemtParms With {.DocType = parts(0), .DocRef = parts(1)})
            Next
            ' CInt throws if UserDiNo or UserYear in App.config is not a number. The district name
            ' args(2) goes before the year, and the APPID args(1) goes last.
            Dim form As New frmAttachments(TELTANORClass.UserName, CInt(TELTANORClass.UserDiNo), args(2), CInt(TELTANORClass.UserYear), parms, args(1))
            AddHandler form.RecordsChanged, Sub(docTypes) Console.WriteLine("Doc types with attachments: " & String.Join(", ", docTypes))
            Application.Run(form)
        ElseIf args.Length >= 3 AndAlso args(0) = "notes" Then
            ' Only a fourth argument of exactly "view" opens the form read-only. "edit", any other
            ' text or no fourth argument all give Edit.
            Dim mode = If(args.Length > 3 AndAlso args(3) = "view", TELTANOREnumerations.DATA_FORM_MODE.View, TELTANOREnumerations.DATA_FORM_MODE.Edit)
            ' Here the year and district are passed as text, unlike frmAttachments, which takes
            ' them as integers.
            Application.Run(New frmNotes(mode, args(1), args(2), TELTANORClass.UserYear, TELTANORClass.UserDiNo, TELTANORClass.UserName))
        Else
            Console.WriteLine("usage: Example.exe attachments APPID DISTRICTNAME DOCTYPE:DOCREF [...]")
            Console.WriteLine("       Example.exe notes TYPE REFERENCE [edit|view]")
        End If
    End Sub

End Module
