''' <summary>
''' CRecipientDetails over a fresh stand-in profile of its own per test (same name "Outlook", so it
''' replaces the last one and never leaves a stale default behind). The address book entry has values of its
''' own, so each assertion shows whether a field came from the entry or from the contact.
''' </summary>
Public Class RecipientDetailsTests
    Implements IDisposable
    ''' <summary>
    ''' xUnit builds a new instance per test, so each test gets its own root, profile and session,
    ''' and Dispose removes the root.
    ''' </summary>
    Private ReadOnly m_root As String = Path.Combine(Path.GetTempPath(), "RecipientDetailsTests", Guid.NewGuid().ToString("N"))
    Private ReadOnly m_profile As New Outlook.Profile("Outlook", m_root)
    Private ReadOnly m_session As New Redemption.RDOSession

    Public Sub New()
        Dim app As New Outlook.Application(m_profile)
        ' The session logs on to the same profile that holds the mail and the contacts.
        m_session.Logon(m_profile.Name)
        ' Settings persist between tests, so each test starts with the body not used for the
        ' title.
        SaveSetting(ElnetoShared.YSUtil_GetAppTitle(), "SendIndividually", "UseBodyForTitle", "False")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(m_root, True)
    End Sub

    Private Function AddEntry(ByVal address As String) As Outlook.AddressEntry
        Dim entry As New Outlook.AddressEntry With {.Name = "Ann Lee (book)", .Address = address, .SMTPAddress = address,
            .FirstName = "A.", .LastName = "Lee-Book", .CompanyName = "Book Co"}
        m_profile.AddressBook.Add(entry)
        Return entry
    End Function

    Private Sub AddContact(ByVal folder As Outlook.MAPIFolder, ByVal emailField As String, ByVal address As String,
                           ByVal company As String, Optional ByVal body As String = "")
        ' The address goes in whichever email slot the caller names, so the tests cover all three
        ' slots.
        folder.AddItem(New Dictionary(Of String, String) From {{"FirstName", "Ann"}, {"LastName", "Lee"},
            {"CompanyName", company}, {"Title", "Owner"}, {emailField, address}, {"Body", body}})
    End Sub

    ''' <summary>As the add-in calls it: a recipient of a new mail, resolved against the address book.</summary>
    Private Function Load(ByVal address As String) As CRecipientDetails
        ' The recipient is added by its address and resolved before Load reads it.
        Dim mail As Redemption.RDOMail = m_session.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderOutbox).Items.Add()
        Dim recipient As Redemption.RDORecipient = mail.Recipients.Add(address)
        mail.Recipients.ResolveAll()
        Dim details As New CRecipientDetails
        Using closer As New MessageBoxCloser
            ' Load must succeed without any message box, even for a recipient that does not
            ' resolve.
            Assert.True(details.Load(recipient, m_session, m_profile.Application))
            Assert.Empty(closer.Captions)
        End Using
        Return details
    End Function

    Private Shared Sub AssertDetails(ByVal details As CRecipientDetails, ByVal first As String, ByVal last As String,
                                     ByVal company As String, ByVal title As String, ByVal fullName As String)
        ' Comparing arrays reports all five values in one failure message.
        Assert.Equal({first, last, company, title, fullName},
                     {details.FirstName, details.LastName, details.CompanyName, details.Title, details.FullName})
    End Sub

    <Fact>
    Public Sub Load_NameFromAddressEntry_RestFromContactInDefaultContacts()
        AddEntry("ann@example.com")
        AddContact(m_profile.Folder("Contacts"), "Email1Address", "bob@example.com", "Bob's Garage")
        ' Only this second contact holds the address, in its second email slot; its names, company
        ' and title win, while the full name still comes from the address entry.
        AddContact(m_profile.Folder("Contacts"), "Email2Address", "ann@example.com", "Lee Bakery")
        AssertDetails(Load("ann@example.com"), "Ann", "Lee", "Lee Bakery", "Owner", "Ann Lee (book)")
        ' No folder shown: the default Contacts folder alone is searched.
        m_profile.CurrentFolder = Nothing
        AssertDetails(Load("ann@example.com"), "Ann", "Lee", "Lee Bakery", "Owner", "Ann Lee (book)")
    End Sub

    <Fact>
    Public Sub LoadDLMember_NameFromAddressEntry_RestFromContact()
        Dim entry As Outlook.AddressEntry = AddEntry("ann@example.com")
        AddContact(m_profile.Folder("Contacts"), "Email3Address", "ann@example.com", "Lee Bakery")
        Dim details As New CRecipientDetails
        Using closer As New MessageBoxCloser
            ' LoadDLMember is given the session's copy of the entry, found by its ID, and no
            ' application.
            Assert.True(details.LoadDLMember(m_session.GetAddressEntryFromID(entry.ID), m_session))
            Assert.Empty(closer.Captions)
        End Using
        AssertDetails(details, "Ann", "Lee", "Lee Bakery", "Owner", "Ann Lee (book)")
    End Sub

    <Fact>
    Public Sub Load_ContactInExplorersFolderComesFirst()
        AddEntry("ann@example.com")
        ' A second contact folder with a path of its own is added to the profile and made current,
        ' as if shown in the explorer.
        Dim clients As New Outlook.MAPIFolder(m_profile, "Clients", Path.Combine(m_root, "Clients"), 2)
        m_profile.Folders.Add(clients)
        m_profile.CurrentFolder = clients
        AddContact(m_profile.Folder("Contacts"), "Email1Address", "ann@example.com", "Lee Bakery")
        AddContact(clients, "Email3Address", "ann@example.com", "Lee Catering")
        ' The current folder's contact wins over the one in Contacts, as its company shows.
        AssertDetails(Load("ann@example.com"), "Ann", "Lee", "Lee Catering", "Owner", "Ann Lee (book)")
    End Sub

    <Fact>
    Public Sub Load_NoContact_KeepsAddressEntryValues()
        AddEntry("ann@example.com")
        AddContact(m_profile.Folder("Contacts"), "Email1Address", "bob@example.com", "Bob's Garage")
        ' No contact matches, so the entry's names and company stay, and Title, which the entry
        ' lacks, is Nothing.
        AssertDetails(Load("ann@example.com"), "A.", "Lee-Book", "Book Co", Nothing, "Ann Lee (book)")
    End Sub

    <Fact>
    Public Sub Load_UnresolvedRecipient_NameIsWhatWasTyped()
        ' An unresolved recipient fills only FullName, with the text that was typed.
        AssertDetails(Load("nobody@example.com"), Nothing, Nothing, Nothing, Nothing, "nobody@example.com")
    End Sub

    <Fact>
    Public Sub Load_UseBodyForTitle_TitleIsBodysFirstLine()
        AddEntry("ann@example.com")
        AddContact(m_profile.Folder("Contacts"), "Email2Address", "ann@example.com", "Lee Bakery", "Head baker" & vbCrLf & "Since 1990")
        SaveSetting(ElnetoShared.YSUtil_GetAppTitle(), "SendIndividually", "UseBodyForTitle", "True")
        ' With the setting True, Title is the body's first line without its line break.
        Assert.Equal("Head baker", Load("ann@example.com").Title)
        SaveSetting(ElnetoShared.YSUtil_GetAppTitle(), "SendIndividually", "UseBodyForTitle", "False")
        ' With the setting False, the contact's own Title field is used.
        Assert.Equal("Owner", Load("ann@example.com").Title)
    End Sub

    <Fact>
    Public Sub Load_AddressWithQuote_FindsContact()
        AddEntry("o'neil@example.com")
        AddContact(m_profile.Folder("Contacts"), "Email2Address", "o'neil@example.com", "O'Neil Farms")
        ' An apostrophe in the address must not stop the contact search.
        AssertDetails(Load("o'neil@example.com"), "Ann", "Lee", "O'Neil Farms", "Owner", "Ann Lee (book)")
    End Sub

    <Theory>
    <InlineData("Manager" & vbCrLf & "Smith", "Manager", "Smith")>
    <InlineData("Manager" & vbLf & "Smith", "Manager", "Smith")>
    <InlineData("Manager", "Manager", "")>
    Public Sub PopLine_ReturnsFirstLineAndLeavesTheRest(ByVal page As String, ByVal line As String, ByVal rest As String)
        ' PopLine takes the page by reference: it returns the text before the first CRLF or LF and
        ' leaves the rest in the page, or an empty page when there is no break.
        Assert.Equal(line, New CRecipientDetails().PopLine(page))
        Assert.Equal(rest, page)
    End Sub
End Class
