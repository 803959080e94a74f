' The engine's part, for trying the add-in: it builds the stand-in Outlook profile, hands the add-in its
' IEngineAPI, queues the campaign file given on the command line as the add-in's compose side would, sends
' the command given as a number (1 show, 2 pause, 3 resume, 4 cancel; show by default) and runs until the
' add-in's windows are closed.
Module Program

    Private Class Engine
        Implements ElnetoInterfaceEngine.IEngineAPI

        Public ReadOnly Property olApp As Outlook.Application Implements ElnetoInterfaceEngine.IEngineAPI.olApp

        Public Sub New(ByVal application As Outlook.Application)
            olApp = application
        End Sub
    End Class

    Sub Main(ByVal args As String())
        Dim profile As New Outlook.Profile("Outlook", Path.Combine(YSUtil_GetAppDataFolder(False), "Profiles", "Outlook"))
        profile.CurrentUser = New Outlook.AddressEntry With {.Name = "Pat Sender", .Address = "pat@example.com", .SMTPAddress = "pat@example.com"}
        profile.Accounts.Add(New Outlook.Account("Pat Sender", "pat@example.com"))
        profile.AddressBook.Add(New Outlook.AddressEntry With {.Name = "Ann Lee", .Address = "ann@example.com", .SMTPAddress = "ann@example.com"})
        If Directory.GetFiles(profile.Folder("Contacts").FolderPath).Length = 0 Then
            profile.Folder("Contacts").AddItem(New Dictionary(Of String, String) From {
                {"FirstName", "Ann"}, {"LastName", "Lee"}, {"CompanyName", "Lee Bakery"}, {"Title", "Owner"}, {"Email1Address", "ann@example.com"}})
        End If
        Dim addIn As New SendIndividually.CAddIn(New Engine(New Outlook.Application(profile)))

        ' One call of CRecipientDetails, as the add-in's other parts make it.
        Dim session As New Redemption.RDOSession
        session.Logon()
        Dim mail As Redemption.RDOMail = session.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderOutbox).Items.Add()
        Dim recipient As Redemption.RDORecipient = mail.Recipients.Add("ann@example.com")
        mail.Recipients.ResolveAll()
        Dim details As New SendIndividually.CRecipientDetails
        details.Load(recipient, session, profile.Application)
        Console.WriteLine("CRecipientDetails: " & details.FirstName & " | " & details.LastName & " | " & details.CompanyName & " | " & details.Title & " | " & details.FullName)

        Dim command As Integer = SendIndividually.SendIndividuallyShared.m_cmdInternalShow
        For Each argument As String In args
            If IsNumeric(argument) Then
                command = CInt(argument)
            Else
                SaveSetting(YSUtil_GetAppTitle(), "SendIndividually", "DataFilePath", Path.GetFullPath(argument))
                SaveSetting(YSUtil_GetAppTitle(), "SendIndividually", "RecipientIndex", "0")
                SaveSetting(YSUtil_GetAppTitle(), "SendIndividually", "SendState", "Sending")
            End If
        Next
        addIn.Command(command)

        Dim watch As New Timer With {.Interval = 500}
        AddHandler watch.Tick, Sub() If Application.OpenForms.Count = 0 Then Application.ExitThread()
        watch.Start()
        Application.Run()
    End Sub

End Module
