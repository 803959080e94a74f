' Stand-in for Outlook's interop assembly (Microsoft.Office.Interop.Outlook). Outlook is the host program and
' is not rebuilt: this holds the members the add-in calls, over a mail profile that the host builds (Profile).
' A profile's folders are directories, and each item in them is one readable text file (ItemFile): header
' lines "Name: value", a blank line, then the body. Templates (.oft) are read in the same format.

Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlBodyFormat
        olFormatUnspecified = 0
        olFormatPlain = 1
        olFormatHTML = 2
        olFormatRichText = 3
    End Enum

    ''' <summary>
    ''' A mail profile as the host gives it: accounts, current user, address book and folders. The first
    ''' profile made is the default one; a new profile replaces one of the same name.
    ''' </summary>
    Public Class Profile
        Private Shared ReadOnly s_profiles As New List(Of Profile)

        Public ReadOnly Property Name As String
        Public ReadOnly Property StoreID As String = Guid.NewGuid().ToString("N")
        Public Property CurrentUser As New AddressEntry
        Public Property Application As Application
        Public ReadOnly Property Accounts As New List(Of Account)
        Public ReadOnly Property AddressBook As New List(Of AddressEntry)
        Public ReadOnly Property Folders As New List(Of MAPIFolder)
        ''' <summary>The folder that the explorer shows.</summary>
        Public Property CurrentFolder As MAPIFolder

        Public Sub New(ByVal name As String, ByVal root As String)
            Me.Name = name
            For Each folderName As String In {"Inbox", "Outbox", "Sent Items", "Drafts", "Contacts"}
                Folders.Add(New MAPIFolder(Me, folderName, Path.Combine(root, folderName), If(folderName = "Contacts", 2, 0)))
            Next
            CurrentFolder = Folder("Inbox")
            SyncLock s_profiles
                Dim index As Integer = s_profiles.FindIndex(Function(p) p.Name = name)
                If index < 0 Then s_profiles.Add(Me) Else s_profiles(index) = Me
            End SyncLock
        End Sub

        Public Function Folder(ByVal folderName As String) As MAPIFolder
            Return Folders.Find(Function(f) f.Name = folderName)
        End Function

        ''' <summary>The profile of that name, or the default one for ""; raises when there is none.</summary>
        Public Shared Function Find(ByVal profileName As String) As Profile
            SyncLock s_profiles
                Dim found As Profile = s_profiles.Find(Function(p) profileName = "" OrElse p.Name = profileName)
                If found Is Nothing Then Throw New ArgumentException("There is no mail profile '" & profileName & "'.")
                Return found
            End SyncLock
        End Function
    End Class

    Public Class Application
        Private ReadOnly m_profile As Profile

        Public Sub New(ByVal profile As Profile)
            m_profile = profile
            profile.Application = Me
        End Sub

        ''' <summary>
        ''' The type argument is ignored here and every call gives a new namespace over the same
        ''' profile, whereas Outlook accepts only "MAPI" and returns its one session namespace.
        ''' </summary>
        Public Function GetNamespace(ByVal type As String) As [NameSpace]
            Return New [NameSpace](m_profile)
        End Function

        ''' <summary>
        ''' Each call gives a new Explorer and never Nothing, unlike Outlook, where ActiveExplorer
        ''' gives Nothing when no explorer window is open.
        ''' </summary>
        Public Function ActiveExplorer() As Explorer
            Return New Explorer(m_profile.CurrentFolder)
        End Function

        ''' <summary>Reads a template: Subject, BodyFormat (Plain, HTML or RichText), To (addresses split by ";") and the body.</summary>
        Public Function CreateItemFromTemplate(ByVal templatePath As String) As MailItem
            Dim fields As Dictionary(Of String, String) = ItemFile.Read(templatePath)
            Dim item As New MailItem(m_profile)
            item.Subject = ItemFile.Field(fields, "Subject")
            item.BodyFormat = [Enum].Parse(GetType(OlBodyFormat), "olFormat" & ItemFile.Field(fields, "BodyFormat"), True)
            item.BodyText = fields("Body")
            For Each address As String In ItemFile.Field(fields, "To").Split(";"c)
                If address.Trim() <> "" Then item.Recipients.Add(address.Trim())
            Next
            Return item
        End Function
    End Class

    Public Class [NameSpace]
        Private ReadOnly m_profile As Profile

        Friend Sub New(ByVal profile As Profile)
            m_profile = profile
        End Sub

        Public ReadOnly Property Accounts As Accounts
            Get
                Return New Accounts(m_profile.Accounts)
            End Get
        End Property
    End Class

    Public Class Accounts
        Private ReadOnly m_accounts As List(Of Account)

        Friend Sub New(ByVal accounts As List(Of Account))
            m_accounts = accounts
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_accounts.Count
            End Get
        End Property

        Public Function Item(ByVal index As Integer) As Account
            Return m_accounts(index - 1)
        End Function
    End Class

    Public Class Account
        Public ReadOnly Property DisplayName As String
        Public ReadOnly Property SmtpAddress As String

        Public Sub New(ByVal displayName As String, ByVal smtpAddress As String)
            Me.DisplayName = displayName
            Me.SmtpAddress = smtpAddress
        End Sub
    End Class

    Public Class Explorer
        Public ReadOnly Property CurrentFolder As MAPIFolder

        Friend Sub New(ByVal currentFolder As MAPIFolder)
            Me.CurrentFolder = currentFolder
        End Sub
    End Class

    Public Class MAPIFolder
        Friend ReadOnly Profile As Profile
        Public ReadOnly Property Name As String
        Public ReadOnly Property FolderPath As String
        ''' <summary>2 for a folder of contacts.</summary>
        Public ReadOnly Property DefaultItemType As Integer
        Public ReadOnly Property EntryID As String = Guid.NewGuid().ToString("N")

        Public Sub New(ByVal profile As Profile, ByVal name As String, ByVal folderPath As String, ByVal defaultItemType As Integer)
            Me.Profile = profile
            Me.Name = name
            Me.FolderPath = folderPath
            Me.DefaultItemType = defaultItemType
            Directory.CreateDirectory(folderPath)
        End Sub

        Public ReadOnly Property StoreID As String
            Get
                Return Profile.StoreID
            End Get
        End Property

        ''' <summary>Adds an item (a contact, say: FirstName, Email1Address, ..., Body) as a file of this folder.</summary>
        Public Sub AddItem(ByVal fields As Dictionary(Of String, String))
            ItemFile.Write(ItemFile.NewPath(Me), fields)
        End Sub
    End Class

    ''' <summary>
    ''' Outlook's AddressEntry has Name, Address and ID but no SMTP, name, company, phone or postal
    ''' fields; there those come from the entry's GetExchangeUser or GetContact result, while this
    ''' stub keeps them on the entry itself.
    ''' </summary>
    Public Class AddressEntry
        Public Property ID As String = Guid.NewGuid().ToString("N")
        Public Property Name As String = ""
        Public Property Address As String = ""
        Public Property SMTPAddress As String = ""
        Public Property FirstName As String = ""
        Public Property LastName As String = ""
        Public Property CompanyName As String = ""
        Public Property Department As String = ""
        Public Property BusinessTelephoneNumber As String = ""
        Public Property MobileTelephoneNumber As String = ""
        Public Property StreetAddress As String = ""
        Public Property City As String = ""
        Public Property StateOrProvince As String = ""
        Public Property PostalCode As String = ""

        Public Sub New()
        End Sub

        ''' <summary>Another view of the same entry, as the Redemption stand-in gives it.</summary>
        Protected Sub New(ByVal source As AddressEntry)
            For Each field As PropertyInfo In GetType(AddressEntry).GetProperties()
                field.SetValue(Me, field.GetValue(source))
            Next
        End Sub
    End Class

    Public Class MailItem
        Private ReadOnly m_profile As Profile
        Private m_draftPath As String = ""

        Friend Sub New(ByVal profile As Profile)
            m_profile = profile
        End Sub

        Public Property Subject As String = ""
        ''' <summary>
        ''' Body and HTMLBody are separate stored strings in this stub, so setting one leaves the
        ''' other and BodyFormat unchanged; in Outlook, setting HTMLBody switches BodyFormat to HTML
        ''' and the plain Body follows the new content.
        ''' </summary>
        Public Property Body As String = ""
        Public Property HTMLBody As String = ""
        Public Property RTFBody As Byte() = {}
        Public Property BodyFormat As OlBodyFormat = OlBodyFormat.olFormatPlain
        Public Property MessageClass As String = "IPM.Note"
        Public Property InternetCodepage As Integer
        Public Property SendAsICal As Boolean
        Public Property BCC As String = ""
        Public Property Sender As AddressEntry
        Public Property SenderEntryID As String = ""
        Public Property SendUsingAccount As Account
        Public Property DeleteAfterSubmit As Boolean
        Public Property Recipients As New Recipients
        Public Property Attachments As New Attachments

        ''' <summary>The body of the item's own format.</summary>
        Friend Property BodyText As String
            Get
                Select Case BodyFormat
                    Case OlBodyFormat.olFormatHTML : Return HTMLBody
                    Case OlBodyFormat.olFormatRichText : Return Encoding.ASCII.GetString(RTFBody)
                    Case Else : Return Body
                End Select
            End Get
            Set(ByVal value As String)
                Select Case BodyFormat
                    Case OlBodyFormat.olFormatHTML : HTMLBody = value
                    Case OlBodyFormat.olFormatRichText : RTFBody = Encoding.ASCII.GetBytes(value)
                    Case Else : Body = value
                End Select
            End Set
        End Property

        ''' <summary>The sender entry, else the sending account, else the profile's user.</summary>
        Public ReadOnly Property SenderName As String
            Get
                If Sender IsNot Nothing Then Return Sender.Name
                If SendUsingAccount IsNot Nothing Then Return SendUsingAccount.DisplayName
                Return m_profile.CurrentUser.Name
            End Get
        End Property

        Public ReadOnly Property SenderEmailAddress As String
            Get
                If Sender IsNot Nothing Then Return Sender.SMTPAddress
                If SendUsingAccount IsNot Nothing Then Return SendUsingAccount.SmtpAddress
                Return m_profile.CurrentUser.SMTPAddress
            End Get
        End Property

        Public Function Copy() As MailItem
            Dim item As MailItem = DirectCast(MemberwiseClone(), MailItem)
            item.m_draftPath = ""
            item.Recipients = New Recipients
            For Each address As String In Recipients.Addresses
                item.Recipients.Add(address)
            Next
            item.Attachments = New Attachments
            item.Attachments.Items.AddRange(Attachments.Items)
            Return item
        End Function

        ''' <summary>Keeps the item in Drafts until it is sent.</summary>
        Public Sub Save()
            If m_draftPath = "" Then m_draftPath = ItemFile.NewPath(m_profile.Folder("Drafts"))
            ItemFile.Write(m_draftPath, Fields())
        End Sub

        ''' <summary>Puts the message into the Outbox.</summary>
        Public Sub Send()
            ' The message is only written as a file into the Outbox folder and stays there, and
            ' DeleteAfterSubmit is merely recorded; Outlook submits the message for sending and
            ' then keeps a copy in Sent Items unless DeleteAfterSubmit is set.
            ItemFile.Write(ItemFile.NewPath(m_profile.Folder("Outbox")), Fields())
            If m_draftPath <> "" Then File.Delete(m_draftPath)
        End Sub

        Private Function Fields() As Dictionary(Of String, String)
            Dim result As New Dictionary(Of String, String)
            result("MessageClass") = MessageClass
            result("To") = String.Join("; ", Recipients.Addresses)
            result("BCC") = BCC
            result("Sender") = SenderName & " <" & SenderEmailAddress & ">"
            result("SenderEntryID") = SenderEntryID
            result("Account") = If(SendUsingAccount Is Nothing, "", SendUsingAccount.SmtpAddress)
            result("Subject") = Subject
            result("BodyFormat") = BodyFormat.ToString().Substring(Len("olFormat"))
            result("Attachments") = String.Join("; ", Attachments.Items.ConvertAll(Function(a) a.FileName & " (" & a.Data.Length & " bytes)"))
            result("DeleteAfterSubmit") = DeleteAfterSubmit.ToString()
            result("Body") = BodyText
            Return result
        End Function
    End Class

    Public Class Recipients
        Friend ReadOnly Addresses As New List(Of String)

        Public ReadOnly Property Count As Integer
            Get
                Return Addresses.Count
            End Get
        End Property

        Public Function Add(ByVal name As String) As Recipient
            Addresses.Add(name)
            Return New Recipient(name)
        End Function

        Public Sub Remove(ByVal index As Integer)
            Addresses.RemoveAt(index - 1)
        End Sub
    End Class

    Public Class Recipient
        Public ReadOnly Property Address As String

        Friend Sub New(ByVal address As String)
            Me.Address = address
        End Sub
    End Class

    Public Class Attachments
        Friend ReadOnly Items As New List(Of Attachment)

        ''' <summary>Keeps the file's content, as Outlook does.</summary>
        Public Function Add(ByVal source As String) As Attachment
            Dim result As New Attachment(Path.GetFileName(source), File.ReadAllBytes(source))
            Items.Add(result)
            Return result
        End Function
    End Class

    Public Class Attachment
        Public ReadOnly Property FileName As String
        Friend ReadOnly Data As Byte()

        Friend Sub New(ByVal fileName As String, ByVal data As Byte())
            Me.FileName = fileName
            Me.Data = data
        End Sub
    End Class

    ''' <summary>Reads and writes the stand-in's item files.</summary>
    Friend Module ItemFile
        Private s_count As Integer

        Function NewPath(ByVal folder As MAPIFolder) As String
            Return Path.Combine(folder.FolderPath, Now.ToString("yyyyMMdd-HHmmss-fff-") & Threading.Interlocked.Increment(s_count).ToString("D4") & ".txt")
        End Function

        Sub Write(ByVal itemPath As String, ByVal fields As Dictionary(Of String, String))
            Dim text As New StringBuilder
            For Each pair As KeyValuePair(Of String, String) In fields
                If pair.Key <> "Body" Then text.Append(pair.Key).Append(": ").AppendLine(pair.Value)
            Next
            text.AppendLine().Append(Field(fields, "Body"))
            File.WriteAllText(itemPath, text.ToString())
        End Sub

        ''' <summary>The header fields (names without case) and the body under "Body"; raises when the file is missing.</summary>
        Function Read(ByVal itemPath As String) As Dictionary(Of String, String)
            Dim fields As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Dim lines As String() = File.ReadAllText(itemPath).Replace(vbCrLf, vbLf).Split(CChar(vbLf))
            Dim index As Integer = 0
            Do While index < lines.Length AndAlso lines(index) <> ""
                Dim colon As Integer = lines(index).IndexOf(":"c)
                If colon > 0 Then fields(lines(index).Substring(0, colon).Trim()) = lines(index).Substring(colon + 1).Trim()
                index += 1
            Loop
            fields("Body") = String.Join(vbCrLf, lines, Math.Min(index + 1, lines.Length), Math.Max(lines.Length - index - 1, 0))
            Return fields
        End Function

        Function Field(ByVal fields As Dictionary(Of String, String), ByVal name As String) As String
            Dim value As String = ""
            fields.TryGetValue(name, value)
            Return If(value, "")
        End Function
    End Module
End Namespace
