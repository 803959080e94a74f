' Gathers name, company and title details for one Outlook recipient or distribution-list member
' through Redemption; Option Compare Text makes this file's string comparisons case-insensitive.
' Load and LoadDLMember first copy fields from the session's address entry, then look up the SMTP
' address among contacts. FindContact searches the folder shown in the active explorer and then
' the default Contacts folder, and FindContactInFolder queries a folder's MAPI table; on a match
' it overwrites first name, last name, company and title. Without a match, the display name and
' SMTP address fall back to the recipient's own values. Callers run one loader and then read the
' read-only properties; failures are shown in a message box and returned as False.
Option Compare Text

Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports Redemption
Imports ElnetoShared

<ProgId("CRecipientDetails_NET.CRecipientDetails")>
Public Class CRecipientDetails

#Region " Private declarations "
    ''' <summary>
    ''' Later writes replace earlier ones, so a contact match wins over the address-entry values for
    ''' first name, last name and company.
    ''' </summary>
    Private m_firstName As String
    Private m_lastName As String
    Private m_address As String
    Private m_businessTelephoneNumber As String
    Private m_companyName As String
    Private m_department As String
    Private m_Title As String
    Private m_name As String
    Private m_street As String
    Private m_city As String
    Private m_state As String
    Private m_postalCode As String
    Private m_mobileTelephoneNumber As String
    Private m_SMTPAddress As String
#End Region

    ''' <summary>
    ''' Reads the member's ID late-bound through Object; an empty ID skips the address-entry copy
    ''' and leaves the fields as they were. On any error, the message box is shown and False is
    ''' returned, and fields already set are kept.
    ''' </summary>
    Public Function LoadDLMember(ByVal DLMember As RDOAddressEntry, ByVal myRDOSession As RDOSession) As Boolean
        On Error GoTo ErrorHandler
        Dim rdoDLID As String
        Dim rdoAddressEntry As RDOAddressEntry

        rdoDLID = CObj(DLMember).ID
        If rdoDLID <> "" Then
            rdoAddressEntry = myRDOSession.GetAddressEntryFromID(rdoDLID)
            If rdoAddressEntry IsNot Nothing Then
                m_firstName = rdoAddressEntry.FirstName
                m_lastName = rdoAddressEntry.LastName
                m_companyName = rdoAddressEntry.CompanyName
                m_SMTPAddress = rdoAddressEntry.SMTPAddress
                m_address = rdoAddressEntry.Address
                m_businessTelephoneNumber = rdoAddressEntry.BusinessTelephoneNumber
                m_department = rdoAddressEntry.Department
                m_name = rdoAddressEntry.Name
                m_street = rdoAddressEntry.StreetAddress
                m_city = rdoAddressEntry.City
                m_state = rdoAddressEntry.StateOrProvince
                m_postalCode = rdoAddressEntry.PostalCode
                m_mobileTelephoneNumber = rdoAddressEntry.MobileTelephoneNumber
            End If
        End If

        Dim rdoFolder As RDOFolder

        ' The member's Application is reached late-bound and cast so the folder currently shown in
        ' Outlook can be found; it may be Nothing.
        rdoFolder = GetRDOCurrentFolder(CType(CObj(DLMember).Application, Outlook.Application), myRDOSession)

        ' The SMTP address always comes from the member; the display name is replaced by the
        ' member's own name only when no contact matches.
        If FindContact(DLMember.SMTPAddress, myRDOSession, rdoFolder) = False Then
            m_SMTPAddress = DLMember.SMTPAddress

            m_name = DLMember.Name
        Else
            m_SMTPAddress = DLMember.SMTPAddress
        End If
        rdoFolder = Nothing
        rdoAddressEntry = Nothing
        ' Returning here keeps the success path out of the error handler.
        Return True
ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, _
        "SendIndividually.CRecipientDetails.Load")
        Return (False)
    End Function


    ''' <summary>
    ''' Follows the same flow as LoadDLMember, but for a message recipient; locLine records the last
    ''' step reached so the error message can show where it stopped.
    ''' </summary>
    Public Function Load(ByVal recip As RDORecipient, ByVal myRDOSession As RDOSession, ByVal olApp As Outlook.Application) As Boolean
        On Error GoTo ErrorHandler
        Dim recipID As String
        Dim rdoAddressEntry As RDOAddressEntry
        Dim oAddressEntry As Redemption.AddressEntry

        recipID = recip.EntryID
        Dim locLine As Integer
        If recipID <> "" Then
            locLine = 2
            rdoAddressEntry = myRDOSession.GetAddressEntryFromID(recipID)

            locLine = 4
            If rdoAddressEntry IsNot Nothing Then
                WriteToLog("LoadRecip", "Found RDO address entry: " & rdoAddressEntry.FirstName)

                On Error Resume Next ' There's a bug in the OL 2003 Object model with firstname set to the customer service resp
                locLine = 6
                m_firstName = rdoAddressEntry.FirstName
                locLine = 8
                m_lastName = rdoAddressEntry.LastName
                locLine = 10
                m_companyName = rdoAddressEntry.CompanyName
                locLine = 12
                m_SMTPAddress = rdoAddressEntry.SMTPAddress
                locLine = 14
                m_address = rdoAddressEntry.Address
                locLine = 16
                m_businessTelephoneNumber = rdoAddressEntry.BusinessTelephoneNumber
                locLine = 18
                m_department = rdoAddressEntry.Department
                locLine = 20
                m_name = rdoAddressEntry.Name
                locLine = 22
                m_street = rdoAddressEntry.StreetAddress
                locLine = 24
                m_city = rdoAddressEntry.City
                locLine = 26
                m_state = rdoAddressEntry.StateOrProvince
                locLine = 28
                m_postalCode = rdoAddressEntry.PostalCode
                locLine = 30
                m_mobileTelephoneNumber = rdoAddressEntry.MobileTelephoneNumber
                ' Clearing here keeps a skipped property error from being reported later, and the
                ' GoTo restores normal error handling before the folder lookup.
                Err.Clear()
                On Error GoTo ErrorHandler
            End If
        End If
        Dim rdoFolder As RDOFolder
        locLine = 32
        rdoFolder = GetRDOCurrentFolder(olApp, myRDOSession)

        locLine = 34
        ' recip.Address is the lookup key; when it is empty, no search runs and contactFound stays
        ' False.
        Dim SMTPAddress As String = recip.Address
        Dim contactFound As Boolean
        contactFound = False
        If SMTPAddress <> "" Then
            locLine = 36
            contactFound = FindContact(SMTPAddress, myRDOSession, rdoFolder)
        End If

        ' Fallback order without a contact: the recipient's SMTPAddress and Name if that address
        ' is non-empty; otherwise its address entry's SMTP address and name; otherwise
        ' recip.Address and recip.Name.
        If contactFound = False Then
            ' assigning the name and address to the correct fields.
            locLine = 380
            If recip.SMTPAddress <> "" Then
                locLine = 382
                m_name = recip.Name
                locLine = 384
                m_SMTPAddress = recip.SMTPAddress
            Else
                locLine = 386
                oAddressEntry = CType(recip.AddressEntry, Redemption.AddressEntry)
                locLine = 400
                If oAddressEntry Is Nothing Then
                    locLine = 420
                    WriteToLog("LoadRecip", "Did not find any address entry: " & SMTPAddress)
                    m_SMTPAddress = SMTPAddress
                    m_name = recip.Name
                Else
                    locLine = 440
                    WriteToLog("LoadRecip", "Found address entry: " & oAddressEntry.SMTPAddress)
                    m_SMTPAddress = oAddressEntry.SMTPAddress
                    m_name = oAddressEntry.Name
                End If
                oAddressEntry = Nothing
            End If
        Else
            ' With a match, the name stays as read from the address entry, and the SMTP address
            ' becomes recip.Address.
            locLine = 46
            m_SMTPAddress = SMTPAddress

        End If

        ' Only the ByVal parameter is cleared; the caller's Outlook.Application reference is
        ' unaffected.
        olApp = Nothing
        rdoFolder = Nothing
        rdoAddressEntry = Nothing


        Return True

ErrorHandler:
        YSUtil_MsgBox("Error occurred at line " & locLine & ".  Reason: " & Err.Description, , _
        "SendIndividually.CRecipientDetails.Load")
        Return False
    End Function

    ''' <summary>
    ''' A given folder is searched first. If it yields nothing, the default Contacts folder is
    ''' searched too, unless its EntryID equals the given folder's, so the same folder is not
    ''' queried twice. With no folder, only the default Contacts folder is searched.
    ''' </summary>
    Private Function FindContact(ByVal SMTPAddress As String, ByVal myRDOSession As RDOSession, ByVal myRDOFolder As RDOFolder) As Boolean
        On Error GoTo ErrorHandler
        Dim bDifferent As Boolean
        Dim tmpRDOFolder As RDOFolder = Nothing


        FindContact = False

        If myRDOFolder IsNot Nothing Then

            ' this processing occurs when the Actionit() method is run
            FindContact = FindContactInFolder(SMTPAddress, myRDOSession, myRDOFolder)

            If FindContact = False Then
                tmpRDOFolder = myRDOSession.GetDefaultFolder(rdoDefaultFolders.olFolderContacts)
                bDifferent = True
                If tmpRDOFolder.EntryID = myRDOFolder.EntryID Then
                    ' Running the Actionit() function
                    bDifferent = False
                End If
                If bDifferent Then
                    FindContact = FindContactInFolder(SMTPAddress, myRDOSession, tmpRDOFolder)
                End If
                tmpRDOFolder = Nothing
            End If
        Else
            ' this processing occurs when the SendIndividually() method is run: only the default Contacts folder is searched
            FindContact = FindContactInFolder(SMTPAddress, myRDOSession, myRDOSession.GetDefaultFolder(rdoDefaultFolders.olFolderContacts))

        End If
        ' Exit Function keeps the success path out of ErrorHandler; on error, the value already
        ' assigned is returned, which is False unless a search had succeeded.
        Exit Function
ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , _
        "SendIndividually.CRecipients.FindContact")
        Return FindContact
    End Function

    ''' <summary>
    ''' Returns True only for a folder whose DefaultItemType is 2 and whose table has a row with the
    ''' address in Email1Address, Email2Address or Email3Address; any other folder, including
    ''' Nothing, leaves the default False.
    ''' </summary>
    Private Function FindContactInFolder(ByVal SMTPAddress As String, ByVal myRDOSession As RDOSession, ByVal myRDOFolder As RDOFolder) As Boolean
        On Error GoTo ErrorHandler
        Dim locLine As Integer
        locLine = 2
        Dim rdoItems As RDOItems
        Dim myRecordset As MAPITable
        If myRDOFolder IsNot Nothing Then
            locLine = 4
            WriteToLog("FindContactInFolder", "Considering folder: " & myRDOFolder.Name)
            If myRDOFolder.DefaultItemType = 2 Then
                rdoItems = myRDOFolder.Items

                locLine = 6
                WriteToLog("FindContact", "Looking for contact with email '" & SMTPAddress & "'")

                Dim dashstar As String
                dashstar = "* "
                FindContactInFolder = False

                myRecordset = rdoItems.MAPITable

                Dim sqlAddress As String = Replace(SMTPAddress, "'", "''")
                Dim DAOrecordset = myRecordset.ExecSQL("SELECT " & dashstar & " FROM Folder WHERE Email1Address = '" & sqlAddress & "'" & " OR Email2Address = '" & sqlAddress & "'" & " OR Email3Address = '" & sqlAddress & "'")

                If DAOrecordset.RecordCount > 0 Then
                    Dim LIMIT As Integer = CInt(DAOrecordset.RecordCount)
                    Dim contactPosition As Integer
                    ' The loop reads the current record and exits, so with several matching
                    ' contacts only the one the recordset is positioned on is used.
                    For contactPosition = 1 To LIMIT
                        WriteToLog("FindContact", "Found contact")
                        GetTitle(DAOrecordset)

                        ' Appending "" turns a null field value into an empty string.
                        m_firstName = DAOrecordset.Fields("FirstName").Value & ""
                        m_lastName = DAOrecordset.Fields("LastName").Value & ""
                        m_companyName = DAOrecordset.Fields("CompanyName").Value & ""

                        FindContactInFolder = True
                        Exit For

                    Next
                Else
                    WriteToLog("FindContact", "Contact not found in " & myRDOFolder.Name & " folder")
                    FindContactInFolder = False
                End If
                DAOrecordset = Nothing
                myRecordset = Nothing
            End If

        End If
        rdoItems = Nothing
        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error occurred at line " & locLine & ".  Reason: " & Err.Description, , _
        "SendIndividually.FindContact")
        Return FindContactInFolder
    End Function

    ''' <summary>
    ''' Takes the Title column first. Then, if the UseBodyForTitle setting stored under the
    ''' application title converts to True, it replaces Title with the first line of the contact's
    ''' body. Any failure in the second step, including a setting that does not convert to Boolean,
    ''' leaves Title empty.
    ''' </summary>
    Private Sub GetTitle(ByVal myRecordset As Object)

        Try
            m_Title = myRecordset.Fields("Title").Value & ""
        Catch ex As Exception
            m_Title = ""
        End Try

        Try
            ' if set in the settings, a line of the body text can be used to create the Title field.
            If CBool(GetSetting(YSUtil_GetAppTitle, "SendIndividually", "UseBodyForTitle", "False")) Then
                ' ToString yields a temporary string, so PopLine's ByRef removal of the line does
                ' not reach the recordset field.
                m_Title = PopLine(myRecordset.Fields("Body").Value.ToString)
                WriteToLog("GetTitle", "Use Body For Title = " & m_Title)
            End If
        Catch ex As Exception
            m_Title = ""
        End Try
    End Sub

    ''' <summary>
    ''' Splits off the first line of page: the text before the first line break is returned, and
    ''' page is shortened to what follows the break. Example: "Mr" &amp; vbCrLf &amp; "John" gives
    ''' pos 3 and returns "Mr"; the CRLF check then moves pos to 4, leaving page as "John". Text
    ''' with no break is returned whole, and page becomes empty.
    ''' </summary>
    Public Function PopLine(ByRef page As String) As String
        Dim pos As Integer
        Dim result As String
        ' This routine optimized for speed
        Try
            ' A line feed is looked for only when the text has no carriage return at all, so a
            ' line feed that comes before the first carriage return stays in the result.
            pos = InStr(page, vbCr, CompareMethod.Text)

            If pos = 0 Then
                pos = InStr(page, Chr(10), CompareMethod.Text)
            End If
            If pos = 0 Then
                result = page
                page = ""
            Else
                result = page.Substring(0, pos - 1)
                Try
                    ' When the break is the last character, the two-character Substring throws;
                    ' the empty Catch ignores this, so only the single break character is dropped.
                    If page.Substring(pos - 1, 2) = vbCrLf Then pos += 1
                Catch
                End Try

                page = page.Substring(pos)
            End If
            Return (result)
        Catch ex As Exception
            YSUtil_MsgBox("Reason: " & Err.Description, , "SendIndividually.PopLine")
            Return page.Trim
        End Try
    End Function


    ''' <summary>
    ''' Maps the folder shown in Outlook's active explorer to an RDOFolder: first by EntryID alone,
    ''' then with the StoreID as well if that lookup gives Nothing. Once Resume Next is set, errors
    ''' no longer reach ErrorHandler, so a failed lookup returns Nothing without a message.
    ''' </summary>
    Private Function GetRDOCurrentFolder(ByVal olApp As Outlook.Application, ByVal myRDOSession As RDOSession) As RDOFolder
        On Error GoTo ErrorHandler
        Dim olExplorer As Outlook.Explorer
        Dim olCurrentFolder As Outlook.MAPIFolder
        Dim myRDOFolder As RDOFolder

        ' With no active explorer, the next line fails into ErrorHandler and Nothing is returned.
        olExplorer = olApp.ActiveExplorer()

        olCurrentFolder = olExplorer.CurrentFolder
        On Error Resume Next ' not all folders have an EntryID
        myRDOFolder = myRDOSession.GetFolderFromID(olCurrentFolder.EntryID)
        If myRDOFolder Is Nothing Then
            myRDOFolder = myRDOSession.GetFolderFromID(olCurrentFolder.EntryID, olCurrentFolder.StoreID)
        End If
        olCurrentFolder = Nothing
        olExplorer = Nothing
        Return myRDOFolder
ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , _
            "SendIndividually.CRecipientsDetails.GetRDOCurrentFolder")
        Return (myRDOFolder)
    End Function

#Region " Public interface "
    ''' <summary>
    ''' Set only when a contact match runs GetTitle; otherwise it stays Nothing.
    ''' </summary>
    Public ReadOnly Property Title() As String
        Get
            Return m_Title
        End Get
    End Property

    Public ReadOnly Property FirstName() As String
        Get
            Return m_firstName
        End Get
    End Property

    Public ReadOnly Property LastName() As String
        Get
            Return m_lastName
        End Get
    End Property

    Public ReadOnly Property CompanyName() As String
        Get
            Return m_companyName
        End Get
    End Property

    ''' <summary>
    ''' Returns the display name chosen by the loader, not a name built from FirstName and LastName.
    ''' </summary>
    Public ReadOnly Property FullName() As String
        Get
            Return m_name
        End Get
    End Property
#End Region

#Region " Private Functions and Procedures "
    ''' <summary>
    ''' A new CLog is created for each message and given "SendIndividually", the calling function's
    ''' name and the text, with False as the last argument.
    ''' </summary>
    Private Sub WriteToLog(ByRef functionName As String, ByRef msg As String)
        Dim mylog As New CLog
        mylog.SaveMessage("SendIndividually", functionName, msg, False)
        mylog = Nothing
    End Sub

#End Region
End Class
