' Holds the state for sending one campaign message to each recipient: a Redemption session, an
' Outlook mail created from an .oft template, campaign data read from an XML file, and settings
' read from the registry. Initialize has to run before Load. It logs on once and sets
' ThreadWork.m_appTitle. Load reads its data-file path under that title and uses the session to
' find the Outbox. Load takes the sender, BCC and recipient nodes from the XML. It then creates
' the mail from the matching template, strips its recipients and derives the report name and body
' format. Several properties read the registry again on every access instead of caching values.
Imports Microsoft.Office.Interop
Imports System
Imports System.Collections.Generic
Imports System.Xml
Imports ElnetoInterfaceEngine
Imports ElnetoShared
Imports ElnetoSoftware.Windows.Forms.YSUserInterface

Friend Class CState

    ''' <summary>
    ''' Created once by Initialize and reused on later calls. Load needs it already logged on to
    ''' reach the Outbox.
    ''' </summary>
    Private m_myRDOSession As Redemption.RDOSession
    ''' <summary>
    ''' Built by Load from the template with every recipient removed. IsLoaded only tests whether
    ''' this is set.
    ''' </summary>
    Private m_myOriginalMail As Outlook.MailItem
    Private m_myRDOOutboxFolder As Redemption.RDOFolder
    Private m_itemMessageClass As String
    ''' <summary>
    ''' Set only when the XML attribute is numeric, so a non-numeric value keeps whatever an earlier
    ''' Load stored.
    ''' </summary>
    Private m_itemInternetCodepage As Long
    Private m_itemSenderEntryId As String
    Private m_itemSenderName As String
    Private m_itemSenderEmailAddress As String
    ''' <summary>
    ''' Text of the first child of the Campaign element. Load also copies it into
    ''' m_itemSenderEmailAddress.
    ''' </summary>
    Private m_itemSendFromAccount As String
    Private m_itemBCCAddress As String
    ''' <summary>
    ''' Child nodes of the third child of the Campaign element. This live node list keeps its XML
    ''' document reachable after Load drops xmlDoc.
    ''' </summary>
    Private m_recipientsList As XmlNodeList
    ''' <summary>
    ''' One of "TEXT", "HTML" or "RTF". Any other body format leaves the value from an earlier Load,
    ''' or Nothing on the first.
    ''' </summary>
    Private m_emailFormat As String
    ''' <summary>
    ''' The template subject passed through MakeValidFileName. campaignName returns this same field.
    ''' </summary>
    Private m_reportName As String
    Private m_utils As Redemption.MAPIUtils

    Private Sub Class_Terminate()

        ' The mail is released through the helper before its field is cleared, since clearing
        ' first would leave nothing to release.
        YSUtil_DestroyComObject(m_myOriginalMail)
        m_recipientsList = Nothing
        m_myRDOOutboxFolder = Nothing
        m_myOriginalMail = Nothing
        m_myRDOSession = Nothing
        m_utils = Nothing

    End Sub

    Public ReadOnly Property myRDOSession() As Redemption.RDOSession
        Get
            myRDOSession = m_myRDOSession
        End Get
    End Property

    ''' <summary>
    ''' Typed As Object, so callers reach the mail late-bound.
    ''' </summary>
    Public ReadOnly Property myOriginalMail() As Object
        Get
            myOriginalMail = m_myOriginalMail
        End Get
    End Property

    Public ReadOnly Property ItemMessageClass() As String
        Get
            ItemMessageClass = m_itemMessageClass
        End Get
    End Property

    Public ReadOnly Property ItemInternetCodepage() As Long
        Get
            ItemInternetCodepage = m_itemInternetCodepage
        End Get
    End Property

    Public ReadOnly Property ItemSenderEntryId() As String
        Get
            ItemSenderEntryId = m_itemSenderEntryId
        End Get
    End Property

    Public ReadOnly Property ItemSenderName() As String
        Get
            ItemSenderName = m_itemSenderName
        End Get
    End Property

    Public ReadOnly Property ItemSendFromAccount() As String
        Get
            ItemSendFromAccount = m_itemSendFromAccount
        End Get
    End Property


    Public ReadOnly Property ItemBCCAddress() As String
        Get
            ItemBCCAddress = m_itemBCCAddress
        End Get
    End Property

    Public ReadOnly Property ItemSenderEmailAddress() As String
        Get
            ItemSenderEmailAddress = m_itemSenderEmailAddress
        End Get
    End Property

    Public ReadOnly Property myRDOOutboxFolder() As Redemption.RDOFolder
        Get
            myRDOOutboxFolder = m_myRDOOutboxFolder
        End Get
    End Property

    Public ReadOnly Property recipientsList() As XmlNodeList
        Get
            recipientsList = m_recipientsList
        End Get
    End Property

    Public ReadOnly Property emailFormat() As String
        Get
            emailFormat = m_emailFormat
        End Get
    End Property

    Public ReadOnly Property reportName() As String
        Get
            reportName = m_reportName
        End Get
    End Property

    ''' <summary>
    ''' Returns the same value as reportName. No separate campaign name is stored.
    ''' </summary>
    Public ReadOnly Property campaignName() As String
        Get
            campaignName = m_reportName
        End Get
    End Property

    ''' <summary>
    ''' Each property from here re-reads the registry under the per-profile title on every access,
    ''' so changes made while running show up on the next read. CInt raises an error if a stored
    ''' value is not numeric.
    ''' </summary>
    Public ReadOnly Property DisplayFirstMessage() As Integer
        Get
            DisplayFirstMessage = CInt(GetSetting(ThreadWork.m_appTitle, "SendIndividually", "DisplayFirstMessage", 1))
        End Get
    End Property

    Public ReadOnly Property SendMessageEveryNSeconds() As Integer
        Get
            SendMessageEveryNSeconds = CInt(GetSetting(ThreadWork.m_appTitle, "SendIndividually", "SendMessageEveryNSeconds", 0))
        End Get
    End Property

    Public ReadOnly Property RecipientIndex() As Integer
        Get
            RecipientIndex = CInt(GetSetting(ThreadWork.m_appTitle, "SendIndividually", "RecipientIndex", 0))
        End Get
    End Property

    ''' <summary>
    ''' Returns "Idle" when no state has been written.
    ''' </summary>
    Public ReadOnly Property SendState() As String
        Get
            SendState = GetSetting(ThreadWork.m_appTitle, "SendIndividually", "SendState", "Idle")
        End Get
    End Property

    Public ReadOnly Property PerformSendReceiveWanted() As Integer
        Get
            PerformSendReceiveWanted = CInt(GetSetting(ThreadWork.m_appTitle, "SendIndividually", "PerformSendReceiveWanted", 0))
        End Get
    End Property

    ''' <summary>
    ''' Reads the key "PerformSendReceive", not one named after the property.
    ''' </summary>
    Public ReadOnly Property PerformSendReceiveAt() As Integer
        Get
            PerformSendReceiveAt = CInt(GetSetting(ThreadWork.m_appTitle, "SendIndividually", "PerformSendReceive", 0))
        End Get
    End Property

    Public ReadOnly Property EmailWhenFinished() As Integer
        Get
            EmailWhenFinished = CInt(GetSetting(ThreadWork.m_appTitle, "SendIndividually", "EmailWhenFinished", 1))
        End Get
    End Property

    ''' <summary>
    ''' Replaced by a new object on every Initialize call, even when the session is reused.
    ''' </summary>
    Public ReadOnly Property Utils() As Redemption.MAPIUtils
        Get
            Utils = m_utils
        End Get
    End Property


    ''' <summary>
    ''' Creates and logs on the session only on the first call. Later calls reuse it and only
    ''' refresh the app title and Utils. On any failure it shows a message box, drops the session
    ''' and returns False.
    ''' </summary>
    Public Function Initialize() As Boolean

        On Error GoTo ErrHandler

        ' lineNo records the step reached, so the handler's message shows where it failed. For
        ' example, 6 means CreateObject failed, 8 profile or logon, 10 the title, and 12
        ' MAPIUtils.
        Dim lineNo As Integer = 6
        If m_myRDOSession Is Nothing Then
            m_myRDOSession = CreateObject("SSOutlook.SSRDOSession")

            lineNo = 8
            Dim currentProfile As String = GetSetting("ElnetoSoftware", "ElnetoSoftware", "CurrentProfile", "")
            ' The stored profile carries the "ElnetoSoftware - " prefix, which is stripped
            ' to get the Outlook profile name. If nothing is stored, Logon runs without a
            ' profile name.
            Dim profile As String = Replace(currentProfile, "ElnetoSoftware - ", "")

            If profile <> "" Then
                m_myRDOSession.Logon(ProfileName:=profile)
            Else
                m_myRDOSession.Logon()
            End If

        End If

        lineNo = 10

        ' All later settings, including DataFilePath, are stored under this title, so they are
        ' kept per profile. This must run before Load. For example, profile "Work" gives the
        ' title "ElnetoSoftware - Work".
        ThreadWork.m_appTitle = "ElnetoSoftware - " & m_myRDOSession.ProfileName

        lineNo = 12

        ' Runs on every call, so a second Initialize discards the earlier MAPIUtils object.
        m_utils = CreateObject("SSOutlook.SSMAPIUtils")

        Initialize = True

        Exit Function

ErrHandler:
        Dim errText As String = "Error occurred at line " & lineNo & ".  Reason: " & Err.Description
        YSUtil_MsgBox(errText, vbOKOnly, My.Application.Info.AssemblyName & ".CState.Initialize")
        ' A later call creates the session and logs on again.
        m_myRDOSession = Nothing
        Initialize = False

    End Function

    ''' <summary>
    ''' True once any Load has assigned the mail. It does not check the recipient list or the other
    ''' fields.
    ''' </summary>
    Public Function IsLoaded() As Boolean

        IsLoaded = False

        If Not m_myOriginalMail Is Nothing Then
            IsLoaded = True
        End If

    End Function

    Public Function Load() As Boolean

        On Error GoTo ErrHandler

        Load = False

        ' Clears the sender fields that come from optional attributes, so values from an earlier
        ' Load don't carry over when an attribute is missing.
        m_itemSenderEntryId = ""
        m_itemSenderName = ""
        m_itemBCCAddress = ""

        Dim lineNo As Integer = 8

        ' Read under the title set by Initialize. Before Initialize, the lookup uses whatever
        ' m_appTitle holds.
        Dim xmlFilePath As String = GetSetting(ThreadWork.m_appTitle, "SendIndividually", "DataFilePath", "")
        ' The template sits next to the data file. ".xml" is replaced case-insensitively wherever
        ' it occurs, so "campaign.XML" becomes "campaign.oft".
        Dim templateFilePath As String = Replace(xmlFilePath, ".xml", ".oft", , , vbTextCompare)

        lineNo = 10

        Dim okay As Boolean = True

        Dim xmlDoc As New XmlDocument
        ' A missing file or malformed XML raises an error here, and the handler reports step 10.
        xmlDoc.Load(xmlFilePath)

        Dim recipientsData As XmlNodeList
        Dim currentNode As XmlNode
        Dim messageClassNode As XmlNode
        Dim internetCodepageNode As XmlNode
        Dim senderEntryIdNode As XmlNode
        Dim senderNameNode As XmlNode
        Dim senderEmailAddressNode As XmlNode

        If okay Then
            ' Only the first Campaign element is used. If there is none, every campaign field
            ' keeps its earlier value, yet Load still goes on and returns True.
            recipientsData = xmlDoc.GetElementsByTagName("Campaign")

            If recipientsData IsNot Nothing Then
                If recipientsData.Count <> 0 Then
                    ' MessageClass and InternetCodepage are required. GetNamedItem returns Nothing
                    ' for a missing attribute, and reading .Value from it raises an error.
                    messageClassNode = recipientsData.Item(0).Attributes.GetNamedItem("MessageClass")
                    m_itemMessageClass = messageClassNode.Value
                    internetCodepageNode = recipientsData.Item(0).Attributes.GetNamedItem("InternetCodepage")

                    ' For example, "65001" is stored as 65001.
                    If IsNumeric(internetCodepageNode.Value) Then
                        m_itemInternetCodepage = CInt(internetCodepageNode.Value)
                    End If

                    senderEntryIdNode = recipientsData.Item(0).Attributes.GetNamedItem("SenderEntryId")

                    If senderEntryIdNode IsNot Nothing Then
                        m_itemSenderEntryId = senderEntryIdNode.Value
                    End If

                    senderNameNode = recipientsData.Item(0).Attributes.GetNamedItem("SenderName")

                    If senderNameNode IsNot Nothing Then
                        m_itemSenderName = senderNameNode.Value
                    End If

                    senderEmailAddressNode = recipientsData.Item(0).Attributes.GetNamedItem("SenderEmailAddress")

                    If senderEmailAddressNode IsNot Nothing Then
                        m_itemSenderEmailAddress = senderEmailAddressNode.Value
                    End If

                    lineNo = 110
                    currentNode = recipientsData.Item(0)
                    lineNo = 112
                    ' The children are taken by position, not by name: 0 is the sending account, 1
                    ' the BCC address and 2 the recipients container. A comment node among them
                    ' shifts these positions, and fewer than three children raises an error.
                    Dim recipientCampaignNodes As XmlNodeList = currentNode.ChildNodes

                    lineNo = 114
                    currentNode = Nothing
                    currentNode = recipientCampaignNodes.Item(0)
                    WriteToLog("Load", "node.Name: " & currentNode.Name)
                    m_itemSendFromAccount = currentNode.InnerText
                    ' Overrides any SenderEmailAddress attribute read above.
                    m_itemSenderEmailAddress = currentNode.InnerText

                    lineNo = 116
                    currentNode = recipientCampaignNodes.Item(1)

                    WriteToLog("Load", "node.Name: " & currentNode.Name)
                    lineNo = 118
                    m_itemBCCAddress = currentNode.InnerText

                    currentNode = recipientCampaignNodes.Item(2)
                    WriteToLog("Load", "node.Name: " & currentNode.Name)
                    m_recipientsList = currentNode.ChildNodes
                    currentNode = Nothing

                End If
            End If

            recipientsData = Nothing

        Else
            YSUtil_MsgBox("Error occurred.  Failed to load xml file at " & xmlFilePath, vbOKOnly, "SendIndividually.CState.Load")
        End If

        xmlDoc = Nothing

        lineNo = 12

        Dim myOutlookApp As Outlook.Application = SendIndividuallyShared.Globals.m_engine.olApp

        ' A template of an earlier load is released before it is replaced.
        YSUtil_DestroyComObject(m_myOriginalMail)
        ' Releasing the previous mail first keeps repeated loads from holding several COM mail
        ' objects.
        m_myOriginalMail = myOutlookApp.CreateItemFromTemplate(templateFilePath)
        WriteToLog("State.Load", "TypeName(m_myOriginalMail): " & OutlookTypeName(m_myOriginalMail))
        WriteToLog("State.Load", "m_myOriginalMail.MessageClass: " & m_myOriginalMail.MessageClass)
        WriteToLog("State.Load", "m_myOriginalRDOMail.Subject: " & m_myOriginalMail.Subject)

        lineNo = 14
        ' The subject becomes a valid file name used as the report and campaign name.
        m_reportName = MakeValidFileName(m_myOriginalMail.Subject)

        lineNo = 16
        ' olFormatUnspecified matches no branch, which leaves m_emailFormat unchanged.
        If m_myOriginalMail.BodyFormat = Outlook.OlBodyFormat.olFormatPlain Then
            m_emailFormat = "TEXT"
        ElseIf m_myOriginalMail.BodyFormat = Outlook.OlBodyFormat.olFormatHTML Then
            m_emailFormat = "HTML"
        ElseIf m_myOriginalMail.BodyFormat = Outlook.OlBodyFormat.olFormatRichText Then
            m_emailFormat = "RTF"
        End If


        lineNo = 18
        ' Recipients is 1-based, and removing an item shifts later ones down, so the loop runs
        ' backwards. With 3 recipients it removes 3, 2 and then 1; a forward loop would skip every
        ' other one.
        For i As Integer = m_myOriginalMail.Recipients.Count To 1 Step -1
            m_myOriginalMail.Recipients.Remove(i)
        Next

        lineNo = 20

        ' m_myRDOSession is Nothing if Initialize did not succeed, and this line then raises an
        ' error under step 20.
        m_myRDOOutboxFolder = m_myRDOSession.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderOutbox)

        myOutlookApp = Nothing

        Load = True

        Exit Function

ErrHandler:

        ' Fields assigned before the failure keep their new values, so a failed Load can leave the
        ' state partly updated.
        Dim errText As String = "Error occurred at line " & lineNo & ".  Reason: " & Err.Description
        YSUtil_MsgBox(errText, vbOKOnly, My.Application.Info.AssemblyName & ".State.Load")
        Load = False

    End Function

    ''' <summary>
    ''' Writes nothing and returns True.
    ''' </summary>
    Public Function Save() As Boolean

        On Error GoTo ErrHandler

        Save = False

        Save = True

        Exit Function

        Dim lineNo As Integer
ErrHandler:
        Dim errText As String = "Error occurred at line " & lineNo & ".  Reason: " & Err.Description
        YSUtil_MsgBox(errText, vbOKOnly, My.Application.Info.AssemblyName & ".State.Save")
        Save = False

    End Function

End Class
