' Sends one message to each recipient of a campaign on a background worker, pausing between sends,
' until the list ends or a stop is requested. DoWork loads the shared campaign state and walks the
' recipient list. SendToOneRecipient builds each copy of the original item, with fields filled in
' from the recipient's XML node, and hands it to PrepareAndSend, which sends it. Progress goes
' back to the UI through the BackgroundWorker. Each step is written to a report file and to the
' application log. m_backgroundProcessCopy and m_appTitle must be set before DoWork runs; m_state
' is created on first use.
Imports System.Threading
Imports ElnetoShared
Imports ElnetoShared.CYSUtil
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports SendIndividually.SendIndividuallyShared
Imports System.Xml
Imports System.IO
Imports System.Text
Imports System.ComponentModel
Imports Redemption


Module ThreadWork
    ''' <summary>
    ''' Campaign state shared by every routine here: recipient list and index, send state, original
    ''' mail, sender settings, Redemption session and report name.
    ''' </summary>
    Friend m_state As CState
    ''' <summary>
    ''' Worker that DoWork runs on; it is polled for cancellation and receives progress reports.
    ''' </summary>
    Friend m_backgroundProcessCopy As BackgroundWorker
    ''' <summary>
    ''' Application name under which every GetSetting and SaveSetting value is stored.
    ''' </summary>
    Friend m_appTitle As String
    ''' <summary>
    ''' Counts sends since the counter was last reset to 0, which happens only when a campaign
    ''' finishes or is cancelled; PrepareAndSend compares it with PerformSendReceiveAt.
    ''' </summary>
    Private m_performSendReceiveIndex As Int32
 

    Sub DoWork()
        Dim sendOK As Boolean
        Dim recipientNode As XmlNode
        On Error GoTo ErrorHandler
        ' lineNo is a step marker shown as the "line" in the error box. Values such as 12 and 14
        ' occur more than once, so a reported number can point to more than one step.
        Dim lineNo As Int32 = 2
        lineNo = 4
        Dim uiState As CUIState
        Dim keepOnProcessing As Boolean

        ' A missing state is created and initialized first; a state that already exists is only
        ' loaded if it is not loaded yet. A failed Load drops the state and returns without
        ' sending anything.
        If (m_state Is Nothing) Then
            m_state = New CState
            If m_state.Initialize Then
                If (Not m_state.Load) Then
                    m_state = Nothing
                    keepOnProcessing = False
                    Return

                End If
            End If

        Else
            lineNo = 6
            If Not m_state.IsLoaded Then
                If Not m_state.Load Then
                    m_state = Nothing
                    keepOnProcessing = False
                    Return

                End If
            End If

        End If

        keepOnProcessing = True

        ' Each pass first checks every stop condition, then sends to one recipient and sleeps. The
        ' worker's own cancel flag is checked before the SendState values, and any of them ends
        ' the loop before a send.
        Do While keepOnProcessing = True


            If m_backgroundProcessCopy.CancellationPending Then
                WriteToReport("Cancelled at " + CStr(Now))
                WriteToLog("Timer", "Cancelled campaign")
                ' Resetting the counter here makes the next campaign count its send/receive point
                ' from its own first send.
                m_performSendReceiveIndex = 0
                keepOnProcessing = False
                Exit Do

            End If

            lineNo = 8
            If m_state.SendState = "Cancelled" Then
                WriteToReport("Cancellation requested by user, exiting")
                keepOnProcessing = False
                Exit Do

            End If

            lineNo = 10
            If m_state.SendState = "Paused" Then
                WriteToReport("Pause requested by user, exiting")
                keepOnProcessing = False
                Exit Do

            End If

            lineNo = 12
            If m_state.SendState = "Suspended" Then
                WriteToReport("Pause requested by Outlook shutdown, exiting")
                keepOnProcessing = False
                Exit Do

            End If

            lineNo = 14
            If m_state.SendState = "Idle" Then
                WriteToReport("Reset requested by user, exiting")
                keepOnProcessing = False
                Exit Do

            End If

            lineNo = 16
            If m_state.recipientsList.Count = 0 Then
                WriteToReport("No recipients specified")
                keepOnProcessing = False
                Exit Do

            End If

            If (keepOnProcessing = True) Then

                lineNo = 12
                ' Index 0 marks the start of a campaign, so the report header is written only
                ' once.
                If (m_state.RecipientIndex = 0) Then
                    WriteToReport("*** Starting New Campaign ***")
                    WriteToReport("Name: " & m_state.myOriginalMail.Subject)
                    WriteToReport("Date: " + CStr(Now))

                End If

                lineNo = 14
                uiState = New CUIState
                If m_state.RecipientIndex >= 0 Then
                    If (Not m_state.recipientsList Is Nothing) Then
                        uiState.progressBarMax = (m_state.recipientsList.Count)
                        uiState.progressBarMin = 1
                        uiState.progressBarValue = (m_state.RecipientIndex + 1)
                        uiState.lblCampaignValue = (m_state.campaignName)
                        uiState.lblProgressValue = ("Sending " + CStr(m_state.RecipientIndex + 1) + " of " + CStr(m_state.recipientsList.Count))
                        uiState.lblSendingFrom = (m_state.ItemSenderEmailAddress)
                        ' The percentage counts recipients already done, while the label counts
                        ' the one being sent. For example, index 4 of 10 gives 40 percent with
                        ' "Sending 5 of 10".
                        uiState.percentComplete = m_state.RecipientIndex / m_state.recipientsList.Count * 100
                    End If
                End If

                lineNo = 19
                recipientNode = m_state.recipientsList(m_state.RecipientIndex)
                ' The result is not checked. A failed or skipped send still moves on to the next
                ' recipient.
                sendOK = SendToOneRecipient(recipientNode, uiState)
                recipientNode = Nothing


                ' When the index is the last in the list, the completion settings are saved and
                ' the loop is set to end after this pass.
                If (m_state.RecipientIndex = (m_state.recipientsList.Count() - 1)) Then
                    lineNo = 20
                    WriteToReport("Finished at " + CStr(Now))
                    WriteToLog("Timer", "Finished campaign")
                    SaveSetting(m_appTitle, "SendIndividually", "RecipientIndex", CStr(-1))
                    SaveSetting(m_appTitle, "SendIndividually", "SendState", "Completed")
                    m_performSendReceiveIndex = 0

                    If (m_state.EmailWhenFinished) Then
                        SendFinishingEmail()
                    End If

                    keepOnProcessing = False

                End If

                ' Stores the index the next pass should send to, so an interrupted campaign can
                ' resume from the saved setting.
                SaveSetting(m_appTitle, "SendIndividually", "RecipientIndex", CStr(m_state.RecipientIndex + 1))
                WriteToLog("Timer", "Delaying " + CStr(m_state.SendMessageEveryNSeconds) + " seconds")
                ' Waits the configured interval plus 250 ms, for example 5 seconds gives
                ' Sleep(5250). The wait also runs after the last recipient, before the loop ends.
                Thread.Sleep(m_state.SendMessageEveryNSeconds * 1000 + 250)

            End If
        Loop

        Exit Sub

ErrorHandler:
        ' Any runtime error ends the whole campaign loop after the message box, because control
        ' does not return into the loop.
        YSUtil_MsgBox("Error occurred at line " + CStr(lineNo) + ".  Reason: " + Err.Description, MsgBoxStyle.OkOnly, My.Application.Info.AssemblyName + "." + "Timer")

        Return

    End Sub


    ''' <summary>
    ''' Errors from the delete are suppressed, so failure is detected only by checking again whether
    ''' the file still exists and is then logged.
    ''' </summary>
    Private Function MyDeleteFile(ByVal myFileName As String) As Boolean
        On Error Resume Next

        If My.Computer.FileSystem.FileExists(myFileName) Then
            My.Computer.FileSystem.DeleteFile(myFileName)

            Err.Clear()
            If My.Computer.FileSystem.FileExists(myFileName) Then
                WriteToLog("MyDeleteFile", "Failed to remove " + myFileName)
            End If
        End If

    End Function
    ''' <summary>
    ''' Creates a new item in the Redemption outbox addressed to the current user, naming the
    ''' campaign and its report. It sends the item and forces delivery. All errors are ignored.
    ''' </summary>
    Private Sub SendFinishingEmail()
        On Error Resume Next

        Dim myNewMailMessage As RDOMail
        Dim myCurrentUserEmailAddress As String

        myNewMailMessage = m_state.myRDOOutboxFolder.Items.Add("IPM.Note")
        myCurrentUserEmailAddress = m_state.myRDOSession.CurrentUser.SMTPAddress

        myNewMailMessage.Recipients.Add(myCurrentUserEmailAddress)
        myNewMailMessage.Recipients.ResolveAll()

        myNewMailMessage.Body = "Campaign '" + m_state.campaignName + "' has finished." + vbCrLf + "See '" + m_state.reportName + "' for details." + vbCrLf + vbCrLf

        myNewMailMessage.Subject = "Send Individually campaign '" + m_state.campaignName + "'"
        myNewMailMessage.Send()
        DoSendReceive()

        myNewMailMessage = Nothing

    End Sub

    ''' <summary>
    ''' Returns True whenever the end of the normal path is reached, including blank addresses,
    ''' skipped sends and failed sends. It is False only when the error handler runs.
    ''' </summary>
    Private Function SendToOneRecipient(ByRef recipient As XmlNode, ByRef uiState As CUIState) As Boolean
        Const THIS_FUNC As String = "SendToOneRecipient"

        Dim myMailItem As Outlook.MailItem
        Dim recipientAddress As Outlook.Recipient
        Dim recipientAttributes As XmlNodeList
        Dim sendFromAccount As Outlook.Account
        Dim bccAddress, sendToAddress, subjectWithFieldsReplaced, bodyWithFieldsReplaced As String
        Dim validSend As Boolean
        Dim showReport As Integer

        On Error GoTo ErrorHandler
        Dim lineNo As Int32 = 2

        ' Each recipient gets a fresh copy of the original item, so fields replaced for one
        ' recipient never carry into the next.
        myMailItem = m_state.myOriginalMail.Copy

        If myMailItem Is Nothing Then
            WriteToLog(THIS_FUNC, "Warning: Failed to cast RDOMail item")
        End If

        WriteToLog(THIS_FUNC, "Original InternetCodepage: " + CStr(myMailItem.InternetCodepage))

        myMailItem.InternetCodepage = CInt(m_state.ItemInternetCodepage)
        WriteToLog(THIS_FUNC, "myMailItem.MessageClass: " + myMailItem.MessageClass)
        WriteToLog(THIS_FUNC, "myMailItem.Subject: " + myMailItem.Subject)

        If (myMailItem.MessageClass = "IPM.Appointment") Then
            lineNo = 4
            ' Appointment items are sent as ordinary mail rather than as iCalendar.
            myMailItem.SendAsICal = False
        End If

        lineNo = 6

        WriteToLog(THIS_FUNC, "myRDOMailCopy.EmailFormat: " + m_state.emailFormat)
        If (m_state.emailFormat = "HTML") Then
            ' The HTML body is copied again from the original so that field replacement starts
            ' from the original markup.
            myMailItem.HTMLBody = m_state.myOriginalMail.HTMLBody
        End If

        lineNo = 8

        ' When the stored sender entry ID resolves to an address entry, that entry becomes the
        ' sender. Otherwise the raw entry ID is assigned directly.
        If (m_state.ItemSenderEntryId <> "") Then
            lineNo = 10
            Dim mySenderAddressEntry As Outlook.AddressEntry

            mySenderAddressEntry = m_state.myRDOSession.GetAddressEntryFromID(m_state.ItemSenderEntryId)

            If (Not mySenderAddressEntry Is Nothing) Then
                lineNo = 12
                myMailItem.Sender = mySenderAddressEntry
                WriteToLog(THIS_FUNC, "Sender Address Entry: " & mySenderAddressEntry.SMTPAddress)
            Else
                lineNo = 14
                myMailItem.SenderEntryID = m_state.ItemSenderEntryId
                WriteToLog(THIS_FUNC, "Sender Entry Id: " & myMailItem.SenderEntryId)
            End If
            mySenderAddressEntry = Nothing

        End If

        lineNo = 16

        If (m_state.ItemSenderEmailAddress <> "") Then
            lineNo = 18

            WriteToLog(THIS_FUNC, "User requested setting sending account to " + m_state.ItemSenderEmailAddress)

            lineNo = 20
            ' The account is used only when an Outlook account with exactly this SMTP address is
            ' found. Otherwise the item keeps its default account.
            sendFromAccount = FetchAccount(m_state.ItemSenderEmailAddress)

            If (Not sendFromAccount Is Nothing) Then
                myMailItem.SendUsingAccount = sendFromAccount
                WriteToLog(THIS_FUNC, "Setting sending account to " + sendFromAccount.DisplayName)
            End If
            sendFromAccount = Nothing


        End If
        lineNo = 22
        ' A recipient node without an "address" attribute raises an error here and ends in the
        ' error box.
        sendToAddress = Trim(recipient.Attributes.GetNamedItem("address").InnerText)

        If (sendToAddress <> "") Then
            lineNo = 24
            recipientAddress = myMailItem.Recipients.Add(sendToAddress)

            lineNo = 26
            bccAddress = m_state.ItemBCCAddress
            WriteToLog(THIS_FUNC, "BCCAddress: " + bccAddress)
            If (bccAddress <> "") Then
                myMailItem.BCC = bccAddress
            End If

            lineNo = 28
            uiState.lblEmailingValue = sendToAddress
            ' The address being mailed is added to the UI state built by DoWork before progress is
            ' reported.
            m_backgroundProcessCopy.ReportProgress(uiState.percentComplete, uiState)

            lineNo = 30
            recipientAttributes = recipient.ChildNodes


            lineNo = 32
            ' Field values come from the recipient node's child nodes. An empty result leaves the
            ' current subject or body in place.
            subjectWithFieldsReplaced = MyReplace(myMailItem.Subject, recipientAttributes, True, Nothing)
            If (subjectWithFieldsReplaced <> "") Then
                myMailItem.Subject = subjectWithFieldsReplaced
            End If

            lineNo = 34
            If (m_state.emailFormat = "HTML") Then

                bodyWithFieldsReplaced = MyReplace(myMailItem.HTMLBody, recipientAttributes, False, myMailItem)

                If (bodyWithFieldsReplaced <> "") Then
                    lineNo = 36
                    myMailItem.HTMLBody = bodyWithFieldsReplaced  'Flush out picts that may have been previously applied
                    On Error Resume Next
                    ' The save between the two assignments of the same HTML body ignores its
                    ' errors, so a failed save does not stop the send.
                    myMailItem.Save()
                    Err.Clear()
                    On Error GoTo ErrorHandler

                    myMailItem.HTMLBody = bodyWithFieldsReplaced

                End If
            ElseIf (m_state.emailFormat = "RTF") Then

                lineNo = 38

                ' RTFBody is a byte array. It is decoded as ASCII text for field replacement and
                ' encoded back the same way.
                Dim myMailItemRTFBodyRaw As String = System.Text.Encoding.ASCII.GetString(myMailItem.RTFBody)

                bodyWithFieldsReplaced = MyReplace(myMailItemRTFBodyRaw, recipientAttributes, False, myMailItem)
                If (bodyWithFieldsReplaced <> "") Then
                    myMailItem.RTFBody = System.Text.Encoding.ASCII.GetBytes(bodyWithFieldsReplaced)

                End If
            ElseIf (m_state.emailFormat = "TEXT") Then

                lineNo = 40

                bodyWithFieldsReplaced = MyReplace(myMailItem.Body, recipientAttributes, True, myMailItem)
                If (bodyWithFieldsReplaced <> "") Then
                    myMailItem.Body = bodyWithFieldsReplaced
                    WriteToLog(THIS_FUNC, "New Plain Text Body: " + vbCrLf + myMailItem.Body)

                End If


            End If

            lineNo = 42
            On Error Resume Next
            myMailItem.Save()
            Err.Clear()
            On Error GoTo ErrorHandler
            WriteToLog(THIS_FUNC, "Sending with SenderName: " + myMailItem.SenderName)
            WriteToLog(THIS_FUNC, "Sending with SenderEmailAddress: " + myMailItem.SenderEmailAddress)

            ' The skip is reported as a missing field. Such a recipient is written as skipped and
            ' is not counted as a valid send.
            If (m_doNotSend) Then
                WriteToReport("Skipped " + sendToAddress + " due to missing field")
                validSend = False
            Else
                lineNo = 44
                validSend = PrepareAndSend(myMailItem)

            End If

            If (validSend) Then
                WriteToReport("Successfully sent to " + sendToAddress)
            Else
                ' Failed sends are reported unless the IncludeAllRecipientsInReport setting is 0;
                ' it defaults to 1.
                showReport = CInt(GetSetting(m_appTitle, "SendIndividually", "IncludeAllRecipientsInReport", CStr((1))))

                If (showReport <> 0) Then
                    WriteToReport("Failed to send to " + sendToAddress)
                End If
            End If

        Else
            WriteToLog(THIS_FUNC, "Warning: Skipped blank email address at index " + CStr(m_state.RecipientIndex))

        End If

        lineNo = 46
        If (m_state.SendState = "Cancelled") Then
            WriteToReport("Cancellation requested, exiting")
        End If


        YSUtil_DestroyComObject(myMailItem)
        myMailItem = Nothing
        SendToOneRecipient = True

        Exit Function
ErrorHandler:

        YSUtil_MsgBox("Error occurred at line " + CStr(lineNo) + ".  Reason: " + Err.Description, _
           MsgBoxStyle.OkOnly, My.Application.Info.AssemblyName + "." + THIS_FUNC)
        ' The copied item is released on the error path too.
        YSUtil_DestroyComObject(myMailItem)

    End Function

    ''' <summary>
    ''' The item is taken as Object and used late-bound, so both Send and DeleteAfterSubmit are
    ''' resolved at run time.
    ''' </summary>
    Private Function PrepareAndSend(ByRef myMail As Object) As Boolean
        Const THIS_FUNC As String = "PrepareAndSend"
        Dim deleteSentMessagesWanted As Int32

        On Error GoTo ErrorHandler

        PrepareAndSend = False 'We are pessematic

        ' A cancelled state stops the send here and returns False.
        If (m_state.SendState = "Cancelled") Then
            WriteToReport("User cancelled")
            Exit Function

        End If

        deleteSentMessagesWanted = CInt(GetSetting(m_appTitle, "SendIndividually", "DeleteSentItems", CStr((0))))
        If (deleteSentMessagesWanted <> 0) Then
            ' With DeleteSentItems nonzero, the copy is not kept in Sent Items after it is
            ' submitted.
            myMail.DeleteAfterSubmit = True
        End If

        myMail.Send()

        If (m_state.PerformSendReceiveWanted <> 0) Then
            m_performSendReceiveIndex = m_performSendReceiveIndex + 1

            ' Delivery is forced only when the counter equals the setting exactly. With
            ' PerformSendReceiveAt = 3, sends 1 and 2 do nothing, send 3 triggers it, and later
            ' sends do not, because the counter has passed 3.
            If (m_state.PerformSendReceiveAt = m_performSendReceiveIndex) Then
                DoSendReceive()
            End If
        End If

        PrepareAndSend = True
        Exit Function

ErrorHandler:

        YSUtil_MsgBox("Error occurred.  Reason: " + Err.Description, MsgBoxStyle.OkOnly, My.Application.Info.AssemblyName + "." + THIS_FUNC)

    End Function

    Private Sub DoSendReceive()

        With m_state.Utils
            .DeliverNow(3, 0)
            WriteToLog("DoSendReceive", "Send Receive performed")
        End With

    End Sub

    ''' <summary>
    ''' Returns the name of the first account in the mail account order. It returns "" when the
    ''' stored OutlookVersion setting starts with "9" or when an error occurs.
    ''' </summary>
    Private Function FetchDefaultAccountName(ByRef myRDOSession As RDOSession) As String
        Const THIS_FUNC As String = "SendIndividually.FetchDefaultAccountName"

        On Error GoTo ErrorHandler
        Dim myAccounts As RDOAccounts
        Dim defaultMailAccounts As RDOAccountOrderList
        Dim defaultAccount As RDOAccount
        Dim strValue As String
        Dim lineNo As Int32 = 2

        FetchDefaultAccountName = ""

        strValue = GetSetting(m_appTitle, "SendIndividually", "OutlookVersion", "")

        If Left(strValue, 1) <> "9" Then
            myAccounts = myRDOSession.Accounts

            lineNo = 12
            defaultMailAccounts = myAccounts.GetOrder(rdoAccountCategory.acMail)

            lineNo = 14
            defaultAccount = defaultMailAccounts.Item(1)

            lineNo = 16
            FetchDefaultAccountName = defaultAccount.Name

            defaultAccount = Nothing
            defaultMailAccounts = Nothing
            myAccounts = Nothing

        End If


        Exit Function
ErrorHandler:

        YSUtil_MsgBox("Error occurred at line " + CStr(lineNo) + ".  Reason: " + Err.Description, _
               MsgBoxStyle.OkOnly, THIS_FUNC)

    End Function

    ''' <summary>
    ''' Searches the Outlook accounts for one whose SMTP address equals the wanted address. It
    ''' returns Nothing when none matches. An empty argument returns the first account instead.
    ''' </summary>
    Private Function FetchAccount(ByVal sendFromAccountWanted As String) As Outlook.Account
        Const THIS_FUNC As String = "SendIndividually.FetchAccount"
        On Error GoTo ErrorHandler
        Dim myOutlookApplication As Outlook.Application
        Dim myOutlookNameSpace As Outlook.NameSpace
        Dim myAccounts As Outlook.Accounts
        Dim mySendFromAccount As Outlook.Account
        Dim mySendFromAccountEmailAddress As String
        Dim iCounter As Integer
        Dim numItems As Integer

        FetchAccount = Nothing

        myOutlookApplication = m_engine.olApp
        myOutlookNameSpace = myOutlookApplication.GetNamespace("MAPI")

        If (sendFromAccountWanted <> "") Then
            myAccounts = myOutlookNameSpace.Accounts
            numItems = myAccounts.Count
            For iCounter = 1 To numItems

                mySendFromAccount = myAccounts.Item(iCounter)

                If (Not mySendFromAccount Is Nothing) Then

                    mySendFromAccountEmailAddress = mySendFromAccount.SmtpAddress

                    If (mySendFromAccountEmailAddress = sendFromAccountWanted) Then
                        FetchAccount = mySendFromAccount
                        Exit For
                    End If
                End If
                mySendFromAccount = Nothing
            Next
        Else
            FetchAccount = myOutlookNameSpace.Accounts.Item(1)
        End If

        myAccounts = Nothing
        Exit Function
ErrorHandler:

        YSUtil_MsgBox("Error occurred.  Reason: " + Err.Description, _
                      MsgBoxStyle.OkOnly, THIS_FUNC)

    End Function
    Public Sub WriteToLog(ByVal functionName As String, ByVal msg As String)

        Dim myApplicationLog As CLog


        ' A new CLog is created for each message, and the function name is prefixed with
        ' "BackgroundSend.".
        myApplicationLog = New CLog()
        myApplicationLog.SaveMessage("SendIndividually", "BackgroundSend." + functionName, msg, False)
        myApplicationLog = Nothing

    End Sub
    Public Sub WriteToReport(ByVal msg As String)

        ' Needs m_state to be set, because the report file is named after the campaign's report
        ' name.
        SaveReportMessage(m_state.reportName, msg)

    End Sub

    Private Sub SaveReportMessage(ByVal reportName As String, ByVal message As String)

        Dim myReportFileName As String
        Dim myAppData As String
        Dim myReportMessage As String
        Dim myWorkFile As System.IO.StreamWriter
        Dim reportWanted As Int32

        On Error GoTo ErrorHandler

        'Report if we should and only if we should
        reportWanted = CInt(GetSetting(m_appTitle, "SendIndividually", "ReportWanted", CStr(1)))
        If (reportWanted <> 0) Then

            myAppData = GetSetting(m_appTitle, "ElnetoSoftware", "AppDataFolder", CYSUtil.YSUtil_GetAppDataFolder(False))

            ' No separator is added, so the folder value must end with one. For example,
            ' "C:\Data\" and "Camp" give "C:\Data\Camp.txt".
            myReportFileName = myAppData + reportName + ".txt"
            myReportMessage = CStr(Now) + vbTab + message

            If My.Computer.FileSystem.FileExists(myReportFileName) Then
                myWorkFile = New System.IO.StreamWriter(myReportFileName, True)
            Else
                myWorkFile = New System.IO.StreamWriter(myReportFileName, False)
            End If

            myWorkFile.WriteLine(myReportMessage)
            myWorkFile.Flush()
            myWorkFile.Close()

        End If

        ' Every report message is also logged, even when the report file is turned off.
        Call WriteToLog("Report", message)

        Exit Sub

ErrorHandler:

        MsgBox("Error occurred during reporting.  Reason: " + Err.Description + vbCrLf + "Trying to write to " + myReportFileName, MsgBoxStyle.OkOnly, My.Application.Info.AssemblyName + "." + "SaveReportMessage")
        Err.Clear()
        ' A failed write leaves the file open: it is closed here, and an error of the close itself is
        ' ignored, so the next report line can open it again.
        On Error GoTo -1
        On Error Resume Next
        myWorkFile.Close()

    End Sub
    ''' <summary>
    ''' Characters are removed rather than replaced, so "a:b?.txt" becomes "ab.txt". A name made
    ''' only of these characters becomes empty.
    ''' </summary>
    Public Function MakeValidFileName(ByVal FileName As String) As String
        ' Description: Accepts a potential file name and removes invalid characters.

        ' Replace invalid characters
        FileName = Replace(FileName, "\", "")
        FileName = Replace(FileName, "/", "")
        FileName = Replace(FileName, ":", "")
        FileName = Replace(FileName, "*", "")
        FileName = Replace(FileName, "?", "")
        FileName = Replace(FileName, Chr(34), "")
        FileName = Replace(FileName, "<", "")
        FileName = Replace(FileName, ">", "")
        FileName = Replace(FileName, "|", "")
        ' Also removes the typographic right single quote, which Windows would allow in a file
        ' name.
        FileName = Replace(FileName, "’", "")

        Return (FileName)

    End Function
End Module
