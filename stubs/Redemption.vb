' Stand-in for Redemption, the MAPI library that the add-in creates through the ProgIds SSOutlook.SSRDOSession
' and SSOutlook.SSMAPIUtils: the members the add-in calls, working over the same profile, folders and item
' files as the Outlook stand-in.

Namespace Redemption

    Public Enum rdoDefaultFolders
        olFolderOutbox = 4
        olFolderContacts = 10
    End Enum

    Public Enum rdoAccountCategory
        acMail = 2
    End Enum

    <ProgId("SSOutlook.SSRDOSession")>
    Public Class RDOSession
        ''' <summary>The profile of the last logon, which MAPIUtils works on.</summary>
        Friend Shared s_loggedOnProfile As Outlook.Profile
        Private m_profile As Outlook.Profile

        ''' <summary>Logs on to the named profile, or to the default one when no name is given.</summary>
        Public Sub Logon(Optional ByVal ProfileName As String = "")
            m_profile = Outlook.Profile.Find(ProfileName)
            s_loggedOnProfile = m_profile
        End Sub

        Public ReadOnly Property ProfileName As String
            Get
                Return m_profile.Name
            End Get
        End Property

        Public ReadOnly Property CurrentUser As RDOAddressEntry
            Get
                Return New RDOAddressEntry(m_profile.CurrentUser, m_profile)
            End Get
        End Property

        Public ReadOnly Property Accounts As RDOAccounts
            Get
                Return New RDOAccounts(m_profile.Accounts)
            End Get
        End Property

        Public Function GetDefaultFolder(ByVal folderType As rdoDefaultFolders) As RDOFolder
            ' Any folder type other than olFolderOutbox gives the Contacts folder in this stub,
            ' unlike Redemption, which opens the profile's folder of the requested type.
            Return New RDOFolder(m_profile.Folder(If(folderType = rdoDefaultFolders.olFolderOutbox, "Outbox", "Contacts")))
        End Function

        ''' <summary>The folder with that ID (in that store, when one is given), or Nothing.</summary>
        Public Function GetFolderFromID(ByVal EntryIDFolder As String, Optional ByVal EntryIDStore As String = "") As RDOFolder
            Dim found As Outlook.MAPIFolder = m_profile.Folders.Find(Function(f) f.EntryID = EntryIDFolder AndAlso (EntryIDStore = "" OrElse f.StoreID = EntryIDStore))
            ' An ID that matches no folder gives Nothing in this stub, unlike Redemption, which
            ' raises an error.
            Return If(found Is Nothing, Nothing, New RDOFolder(found))
        End Function

        ''' <summary>The address book's entry with that ID, or Nothing.</summary>
        Public Function GetAddressEntryFromID(ByVal EntryID As String) As RDOAddressEntry
            Dim found As Outlook.AddressEntry = m_profile.AddressBook.Find(Function(e) e.ID = EntryID)
            ' An unknown ID likewise gives Nothing here, where Redemption raises an error.
            Return If(found Is Nothing, Nothing, New RDOAddressEntry(found, m_profile))
        End Function
    End Class

    <ProgId("SSOutlook.SSMAPIUtils")>
    Public Class MAPIUtils
        ''' <summary>
        ''' Delivers the Outbox of the logged-on profile: each message moves to Sent Items, or is deleted when
        ''' DeleteAfterSubmit is set.
        ''' </summary>
        Public Sub DeliverNow(Optional ByVal Flags As Integer = 0, Optional ByVal ParentWndHandle As Integer = 0)
            Dim profile As Outlook.Profile = RDOSession.s_loggedOnProfile
            ' Flags and ParentWndHandle are ignored, and delivery happens by moving item files at
            ' once, unlike Redemption, which asks the MAPI spooler to deliver.
            For Each message As String In Directory.GetFiles(profile.Folder("Outbox").FolderPath)
                If Outlook.ItemFile.Field(Outlook.ItemFile.Read(message), "DeleteAfterSubmit") = "True" Then
                    File.Delete(message)
                Else
                    File.Move(message, Path.Combine(profile.Folder("Sent Items").FolderPath, Path.GetFileName(message)))
                End If
            Next
        End Sub
    End Class

    Public Class RDOFolder
        Private ReadOnly m_folder As Outlook.MAPIFolder

        Friend Sub New(ByVal folder As Outlook.MAPIFolder)
            m_folder = folder
        End Sub

        Public ReadOnly Property EntryID As String
            Get
                Return m_folder.EntryID
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return m_folder.Name
            End Get
        End Property

        Public ReadOnly Property DefaultItemType As Integer
            Get
                Return m_folder.DefaultItemType
            End Get
        End Property

        Public ReadOnly Property Items As RDOItems
            Get
                Return New RDOItems(m_folder)
            End Get
        End Property
    End Class

    Public Class RDOItems
        Private ReadOnly m_folder As Outlook.MAPIFolder

        Friend Sub New(ByVal folder As Outlook.MAPIFolder)
            m_folder = folder
        End Sub

        Public Function Add(Optional ByVal messageClass As String = "IPM.Note") As RDOMail
            ' Only the folder's profile reaches the new message, not the folder itself, unlike
            ' Redemption, which creates the item in that folder.
            Return New RDOMail(m_folder.Profile, messageClass)
        End Function

        Public ReadOnly Property MAPITable As MAPITable
            Get
                Return New MAPITable(m_folder)
            End Get
        End Property
    End Class

    ''' <summary>A message, sent through the same Outbox as Outlook's.</summary>
    Public Class RDOMail
        Private ReadOnly m_mail As Outlook.MailItem
        Public ReadOnly Property Recipients As RDORecipients

        Friend Sub New(ByVal profile As Outlook.Profile, ByVal messageClass As String)
            m_mail = New Outlook.MailItem(profile) With {.MessageClass = messageClass}
            Recipients = New RDORecipients(profile)
        End Sub

        Public Property Subject As String
            Get
                Return m_mail.Subject
            End Get
            Set(ByVal value As String)
                m_mail.Subject = value
            End Set
        End Property

        Public Property Body As String
            Get
                Return m_mail.Body
            End Get
            Set(ByVal value As String)
                m_mail.Body = value
            End Set
        End Property

        Public Sub Send()
            For Each recipient As RDORecipient In Recipients.Items
                m_mail.Recipients.Add(If(recipient.SMTPAddress <> "", recipient.SMTPAddress, recipient.Address))
            Next
            m_mail.Send()
        End Sub
    End Class

    Public Class RDORecipients
        Private ReadOnly m_profile As Outlook.Profile
        Friend ReadOnly Items As New List(Of RDORecipient)

        Friend Sub New(ByVal profile As Outlook.Profile)
            m_profile = profile
        End Sub

        Public Function Add(ByVal name As String) As RDORecipient
            Dim result As New RDORecipient(name)
            Items.Add(result)
            Return result
        End Function

        ''' <summary>Resolves each recipient against the address book by its SMTP address, address or name.</summary>
        Public Sub ResolveAll()
            ' This stub's ResolveAll returns nothing, unlike Redemption's, which returns whether
            ' every recipient was resolved.
            For Each recipient As RDORecipient In Items
                Dim entry As Outlook.AddressEntry = m_profile.AddressBook.Find(
                    Function(e) {e.SMTPAddress, e.Address, e.Name}.Contains(recipient.Address, StringComparer.OrdinalIgnoreCase))
                If entry IsNot Nothing Then recipient.Resolve(New RDOAddressEntry(entry, m_profile))
            Next
        End Sub
    End Class

    ''' <summary>An unresolved recipient has only its name and address.</summary>
    Public Class RDORecipient
        Public ReadOnly Property Address As String
        Public Property Name As String
        Public Property EntryID As String = ""
        Public Property SMTPAddress As String = ""
        Public Property AddressEntry As RDOAddressEntry

        Friend Sub New(ByVal name As String)
            Address = name
            Me.Name = name
        End Sub

        Friend Sub Resolve(ByVal entry As RDOAddressEntry)
            AddressEntry = entry
            EntryID = entry.ID
            Name = entry.Name
            SMTPAddress = entry.SMTPAddress
        End Sub
    End Class

    ''' <summary>Declared by the add-in; contacts are read through MAPITable.</summary>
    Public Class RDOContactItem
    End Class

    Public Class AddressEntry
        Inherits Outlook.AddressEntry

        Friend Sub New(ByVal source As Outlook.AddressEntry)
            MyBase.New(source)
        End Sub
    End Class

    ''' <summary>An address book entry: usable as Outlook's AddressEntry and as Redemption's.</summary>
    Public Class RDOAddressEntry
        Inherits AddressEntry
        Private ReadOnly m_profile As Outlook.Profile

        Friend Sub New(ByVal source As Outlook.AddressEntry, ByVal profile As Outlook.Profile)
            MyBase.New(source)
            m_profile = profile
        End Sub

        Public ReadOnly Property Application As Outlook.Application
            Get
                Return m_profile.Application
            End Get
        End Property
    End Class

    Public Class MAPITable
        Private ReadOnly m_folder As Outlook.MAPIFolder

        Friend Sub New(ByVal folder As Outlook.MAPIFolder)
            m_folder = folder
        End Sub

        ''' <summary>
        ''' Evaluates "SELECT * FROM Folder WHERE Field = 'value' OR Field = 'value' ..." over the folder's items
        ''' ('' is a quote inside a value; names and values compare without case).
        ''' </summary>
        Public Function ExecSQL(ByVal sql As String) As Recordset
            ' Only the quoted equality conditions after WHERE are read, and they join as OR
            ' whatever the connector; the table name is ignored, unlike Redemption, which parses
            ' the full statement.
            Dim where As String = sql.Substring(sql.IndexOf(" WHERE ", StringComparison.OrdinalIgnoreCase) + Len(" WHERE "))
            Dim rows As New List(Of Dictionary(Of String, String))
            Dim itemPaths As String() = Directory.GetFiles(m_folder.FolderPath)
            Array.Sort(itemPaths)
            For Each itemPath As String In itemPaths
                Dim fields As Dictionary(Of String, String) = Outlook.ItemFile.Read(itemPath)
                For Each condition As Match In Regex.Matches(where, "(\w+)\s*=\s*'((?:[^']|'')*)'")
                    If String.Equals(Outlook.ItemFile.Field(fields, condition.Groups(1).Value), condition.Groups(2).Value.Replace("''", "'"), StringComparison.OrdinalIgnoreCase) Then
                        rows.Add(fields)
                        Exit For
                    End If
                Next
            Next
            Return New Recordset(rows)
        End Function
    End Class

    ''' <summary>The rows that ExecSQL found; the first row is the current one.</summary>
    Public Class Recordset
        Private ReadOnly m_rows As List(Of Dictionary(Of String, String))

        Friend Sub New(ByVal rows As List(Of Dictionary(Of String, String)))
            m_rows = rows
        End Sub

        Public ReadOnly Property RecordCount As Integer
            Get
                Return m_rows.Count
            End Get
        End Property

        Public Function Fields(ByVal name As String) As Field
            Dim value As String = Nothing
            m_rows(0).TryGetValue(name, value)
            Return New Field(value)
        End Function
    End Class

    Public Class Field
        Public ReadOnly Property Value As Object

        Friend Sub New(ByVal value As Object)
            Me.Value = value
        End Sub
    End Class

    Public Class RDOAccounts
        Private ReadOnly m_accounts As List(Of Outlook.Account)

        Friend Sub New(ByVal accounts As List(Of Outlook.Account))
            m_accounts = accounts
        End Sub

        Public Function GetOrder(ByVal category As rdoAccountCategory) As RDOAccountOrderList
            ' The category is ignored, so the accounts come back in their stored order, unlike
            ' Redemption, which orders them for the category.
            Return New RDOAccountOrderList(m_accounts)
        End Function
    End Class

    Public Class RDOAccountOrderList
        Private ReadOnly m_accounts As List(Of Outlook.Account)

        Friend Sub New(ByVal accounts As List(Of Outlook.Account))
            m_accounts = accounts
        End Sub

        Public Function Item(ByVal index As Integer) As RDOAccount
            Return New RDOAccount(m_accounts(index - 1).DisplayName)
        End Function
    End Class

    Public Class RDOAccount
        Public ReadOnly Property Name As String

        Friend Sub New(ByVal name As String)
            Me.Name = name
        End Sub
    End Class
End Namespace
