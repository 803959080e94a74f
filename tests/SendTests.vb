''' <summary>
''' End-to-end tests of a campaign run. Each test builds a CampaignRun from a template and a
''' recipient list, starts it with the add-in's show command and polls the window and mail folders
''' until the run settles. They check merged messages, skips, attachments, delays and send/receive
''' batching. They also check the pause, suspend, resume and cancel commands, which act through the
''' shared engine state in ThreadWork and the progress window.
''' </summary>
Public Class SendTests

    ''' <summary>
    ''' Header lines, a blank line, then the body; both Subject and body carry Substitute tags, and
    ''' each copy must show its own recipient in a To line.
    ''' </summary>
    Private Const Template As String = "Subject: Offer for [Substitute: First Name, Default: ""Friend""]" & vbLf & "BodyFormat: Plain" & vbLf &
        "To: old@example.com" & vbLf & vbLf & "Dear [Substitute: First Name, Default: ""Friend""] of [Substitute: Company Name, Default: ""your firm""]."
    Private Shared ReadOnly Three As String = CampaignRun.Recipient("ann@example.com", "Ann") & CampaignRun.Recipient("bob@example.com", "Bob") &
        CampaignRun.Recipient("cy@example.com", "Cy")

    ''' <summary>Each address must be in the folder exactly once.</summary>
    Private Shared Sub AssertEachSentOnce(ByVal messages As String())
        ' The length check at the end rules out extra copies, so a pause or resume can neither
        ' resend nor drop anyone.
        For Each address As String In {"ann@example.com", "bob@example.com", "cy@example.com"}
            Assert.Single(messages, Function(m) m.Contains("To: " & address))
        Next
        Assert.Equal(3, messages.Length)
    End Sub

    <Fact>
    Public Sub ShowCommand_SendsEachRecipientItsOwnCopy()
        ' Four entries: one has an empty first name and one has a blank address.
        Using run As New CampaignRun(Template, CampaignRun.Recipient("ann@example.com", "Ann") & CampaignRun.Recipient("bob@example.com", "") &
            CampaignRun.Recipient(" ", "Nobody") & CampaignRun.Recipient("cy@example.com", "Cy"))
            Dim progress As New List(Of String)
            run.AddIn.Command(m_cmdInternalShow)
            Assert.True(run.WaitFor(Function()
                                        progress.Add(run.Window.lblProgressValue.Text)
                                        Return run.Window.Text = "Complete"
                                    End Function))
            ' The blank-address entry counts in the total of four.
            Assert.Contains("Sending 2 of 4", progress)
            Assert.StartsWith("Finished sending at", run.Window.lblProgressValue.Text)
            Assert.Equal("sales@example.com", run.Window.lblSendingFrom.Text)
            Assert.Equal("Completed", run.State)

            ' The send/receive at the end delivered the Outbox, the finishing message to the user last.
            Assert.Empty(run.Messages("Outbox"))
            Dim sent As String() = run.Messages("Sent Items")
            ' Three copies plus the finishing message; the blank-address entry produced none.
            Assert.Equal(4, sent.Length)
            Assert.Contains("BCC: boss@example.com", sent(0))
            Assert.Contains("Account: sales@example.com", sent(0))
            Assert.Contains("Subject: Offer for Ann", sent(0))
            Assert.EndsWith("Dear Ann of your firm.", sent(0))
            ' The empty first name falls back to its default, in the subject too.
            Assert.Contains("Subject: Offer for Friend", sent(1))
            Assert.Contains("To: cy@example.com", sent(2))
            Assert.Contains("To: pat@example.com", sent(3))
            ' The finishing message names the campaign by the template's raw subject, with colons
            ' and quotes removed.
            Assert.Contains("Campaign 'Offer for [Substitute First Name, Default Friend]' has finished.", sent(3))

            Dim report As String = run.Report()
            Assert.Contains("*** Starting New Campaign ***", report)
            Assert.Contains("Successfully sent to bob@example.com", report)
            Assert.Contains("Finished at", report)
        End Using
    End Sub

    <Theory>
    <InlineData("HTML", "<p>Dear <b>[Substitute: First Name, Default: &quot;Friend&quot;]</b></p>", "<p>Dear <b>Ann</b></p>")>
    <InlineData("RichText", "{\rtf1 Dear [Substitute: First Name, Default: ""Friend""]\par}", "{\rtf1 Dear Ann\par}")>
    Public Sub ShowCommand_ReplacesTheFieldsOfHtmlAndRtfBodies(ByVal format As String, ByVal body As String, ByVal expected As String)
        Using run As New CampaignRun("Subject: Hello" & vbLf & "BodyFormat: " & format & vbLf & vbLf & body,
                                   CampaignRun.Recipient("ann@example.com", "Ann"), "EmailWhenFinished", "0")
            run.AddIn.Command(m_cmdInternalShow)
            Assert.True(run.WaitFor(Function() run.Window.Text = "Complete"))
            Dim message As String = run.Messages("Outbox").Single()
            Assert.Contains("BodyFormat: " & format, message)
            Assert.EndsWith(expected, message)
        End Using
    End Sub

    <Fact>
    Public Sub ShowCommand_AttachesFilesAndSkipsDoNotSend()
        ' The first recipient has a file field, and the second has an empty first name that meets
        ' a Do not send default; DeleteSentItems is on.
        Using run As New CampaignRun("Subject: Offer for [Substitute: First Name, Default: ""Friend""]" & vbLf & "BodyFormat: Plain" & vbLf & vbLf &
            "Dear [Substitute: First Name, Default: ""Do not send""].[Substitute: Price List, Default: """"]",
            "<Recipient address=""ann@example.com""><Field name=""First Name"">Ann</Field><Field name=""Price List"">PRICES</Field></Recipient>" &
            CampaignRun.Recipient("bob@example.com", "") & CampaignRun.Recipient("cy@example.com", "Cy"),
            "EmailWhenFinished", "0", "DeleteSentItems", "1")
            Dim priceList As String = Path.Combine(run.Folder, "prices.txt")
            File.WriteAllText(priceList, "12345")
            ' The file's path is known only once the run has a folder, so the data file is
            ' rewritten to hold it.
            File.WriteAllText(Path.Combine(run.Folder, "Campaign.xml"), File.ReadAllText(Path.Combine(run.Folder, "Campaign.xml")).Replace("PRICES", priceList))
            run.AddIn.Command(m_cmdInternalShow)
            Assert.True(run.WaitFor(Function() run.Window.Text = "Complete"))
            Dim sent As String() = run.Messages("Outbox")
            ' The second recipient is skipped, leaving two messages.
            Assert.Equal(2, sent.Length)
            ' Five bytes is the length of the text written above; the empty attachment tag adds
            ' nothing to the body.
            Assert.Contains("Attachments: prices.txt (5 bytes)", sent(0))
            Assert.EndsWith("Dear Ann.", sent(0))
            Assert.Contains("DeleteAfterSubmit: True", sent(0))
            Assert.Contains("To: cy@example.com", sent(1))
            Assert.Contains("Skipped bob@example.com due to missing field", run.Report())
            ' The skipped recipient is reported both as a skip and as a failure.
            Assert.Contains("Failed to send to bob@example.com", run.Report())
        End Using
    End Sub

    <Fact>
    Public Sub ShowCommand_FollowsTheDelayAndSendReceiveSettings()
        ' Settings are a one-second delay, send/receive on with value 2, and no report; the counts
        ' below show their effect.
        Using run As New CampaignRun(Template, Three, "EmailWhenFinished", "0", "SendMessageEveryNSeconds", "1",
                                   "PerformSendReceiveWanted", "1", "PerformSendReceive", "2", "ReportWanted", "0")
            Dim watch As Stopwatch = Stopwatch.StartNew()
            run.AddIn.Command(m_cmdInternalShow)
            Assert.True(run.WaitFor(Function() run.Window.Text = "Complete"))
            Assert.True(watch.Elapsed.TotalSeconds >= 3, "three sends, each followed by 1.25 s")
            ' Two of the three messages were delivered by a send/receive, and the third waits in
            ' the Outbox.
            Assert.Equal(2, run.Messages("Sent Items").Length)
            Assert.Single(run.Messages("Outbox"))
            ' With the report off, no report file named after the cleaned subject is written.
            Assert.False(File.Exists(Path.Combine(run.Folder, "Offer for [Substitute First Name, Default Friend].txt")))
        End Using
    End Sub

    <Theory>
    <InlineData("Campaign.xml")>
    <InlineData("Campaign.oft")>
    Public Sub ShowCommand_EndsTheLoadWithTheErrorOfAMissingFile(ByVal missing As String)
        Using run As New CampaignRun(Template, Three)
            ' Removing either campaign file must end the load before anything is queued.
            File.Delete(Path.Combine(run.Folder, missing))
            Using closer As New MessageBoxCloser
                run.AddIn.Command(m_cmdInternalShow)
                Assert.Single(closer.Captions)
            End Using
            Assert.Contains(Path.Combine(run.Folder, missing), TestEnv.LogText())
            ' The engine state stays unset, so no run began.
            Assert.Null(ThreadWork.m_state)
            Assert.Empty(run.Messages("Outbox"))
        End Using
    End Sub

    <Fact>
    Public Sub PauseAndResume_SendEachRecipientOnce()
        ' A two-second delay leaves time to pause after the first message.
        Using run As New CampaignRun(Template, Three, "EmailWhenFinished", "0", "SendMessageEveryNSeconds", "2")
            run.AddIn.Command(m_cmdInternalShow)
            Assert.True(run.WaitForPause())
            run.Window.cmdPause.PerformClick()
            Assert.True(run.WaitFor(Function() run.Window.lblProgressValue.Text = "Paused..."))
            Assert.Equal("Paused", run.State)
            ' Index reads 1 with one message in the Outbox.
            Assert.Equal("1", run.Index)
            Assert.Single(run.Messages("Outbox"))

            run.Window.cmdResume.PerformClick()
            Assert.True(run.WaitFor(Function() run.Window.Text = "Complete"))
            ' Resuming continues from the saved index, so each recipient still gets one copy.
            AssertEachSentOnce(run.Messages("Outbox"))
        End Using
    End Sub

    <Fact>
    Public Sub OKHidesARunningCampaignAndCancelStopsIt()
        Using run As New CampaignRun(Template, Three, "EmailWhenFinished", "0", "SendMessageEveryNSeconds", "2")
            run.AddIn.Command(m_cmdInternalShow)
            Dim window As frmBackgroundProgress = run.Window
            Assert.True(run.WaitForPause())
            window.cmdOK.PerformClick()
            ' OK only hides a running campaign's window, and closing it also hides it instead of
            ' disposing it.
            Assert.False(window.Visible)
            window.Show()
            window.Close()
            Assert.False(window.Visible)
            Assert.False(window.IsDisposed)

            window.Show()
            window.cmdCancel.PerformClick()
            Assert.True(run.WaitFor(Function() Not window.cmdCancel.Enabled))
            Assert.Equal("Cancelled", run.State)
            ' A cancelled run's index is zero or below, and fewer than all three messages were
            ' sent.
            Assert.True(CInt(run.Index) <= 0)
            Assert.True(run.Messages("Outbox").Length < 3)
            window.cmdOK.PerformClick()
            Assert.True(window.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub EngineCommands_SuspendResumeAndCancel()
        Using run As New CampaignRun(Template, Three, "EmailWhenFinished", "0", "SendMessageEveryNSeconds", "2")
            run.AddIn.Command(m_cmdInternalShow)
            Assert.True(run.WaitForPause())
            run.AddIn.Command(m_cmdInternalPause)
            ' The pause command marks the run Suspended, and the background worker then stops.
            Assert.Equal("Suspended", run.State)
            Assert.True(run.WaitFor(Function() Not ThreadWork.m_backgroundProcessCopy.IsBusy))
            Assert.Single(run.Messages("Outbox"))

            ' As after a restart of Outlook: the window is gone when the engine resumes.
            run.Window.Close()
            Assert.Null(run.Window)
            run.AddIn.Command(m_cmdInternalResume)
            ' Resuming opens a new window and finishes the remaining recipients.
            Assert.True(run.WaitFor(Function() run.Window.Text = "Complete"))
            AssertEachSentOnce(run.Messages("Outbox"))

            run.AddIn.Command(m_cmdInternalHalt)
            Assert.Equal("Cancelled", run.State)
            ' Halting after completion still marks the run Cancelled, with index -1.
            Assert.Equal("-1", run.Index)
        End Using
    End Sub

    <Fact>
    Public Sub EngineCommands_ReachAnAddInThatShowedNoWindowYet()
        Using run As New CampaignRun(Template, Three, "EmailWhenFinished", "0")
            ' With the cached app title cleared and a fresh add-in, the commands must act on the
            ' run with no window shown.
            ThreadWork.m_appTitle = Nothing
            Dim addIn As New CAddIn(run)
            addIn.Command(m_cmdInternalPause)
            Assert.Equal("Suspended", run.State)
            Assert.Null(run.Window)
            addIn.Command(m_cmdInternalResume)
            Assert.True(run.WaitFor(Function() run.Window.Text = "Complete"))
            AssertEachSentOnce(run.Messages("Outbox"))
        End Using
    End Sub

End Class
