' Shows and controls a background send: a persisted "SendState" setting decides the labels and
' buttons, and a BackgroundWorker starts when that state is Sending. Pause, Resume and Cancel
' write a new SendState and then cancel or restart the worker, and Command routes integer codes to
' the same handlers. The worker's DoWork event calls DoWork() off the UI thread. ProgressChanged
' copies a CUIState into the labels and progress bar, and RunWorkerCompleted picks the final
' display from m_state.SendState. The fields m_state, m_backgroundProcess and
' m_backgroundProcessCopy are set together and cleared together on load failure and on close.
Imports ElnetoShared.CYSUtil

Public Class frmBackgroundProgress 
    Inherits System.Windows.Forms.Form 

    ''' <summary>
    ''' Compares the code with four SendIndividuallyShared values; any other code does nothing, and
    ''' the function never assigns a return value.
    ''' </summary>
    Public Function Command(ByRef internalCommand As Integer) As Boolean
        ' Commands sent from Outlook
        If internalCommand = SendIndividuallyShared.m_cmdInternalShow Then
            WriteToLog("OutlookMessage", "Show cmd from Outlook")
            Show()
        ElseIf internalCommand = SendIndividuallyShared.m_cmdInternalPause Then
            WriteToLog("OutlookMessage", "Suspend cmd from Outlook")
            ' Unlike cmdPause_Click, this only stores Suspended; it does not call CancelAsync or
            ' change the buttons.
            SaveSetting(m_appTitle, "SendIndividually", "SendState", "Suspended")
        ElseIf internalCommand = SendIndividuallyShared.m_cmdInternalResume Then
            WriteToLog("OutlookMessage", "Resuming cmd from Outlook")
            ' This goes through the Resume handler, so if the worker is still busy, the error box is
            ' shown.
            Show()
            cmdResume_Click(cmdResume, New System.EventArgs())
        ElseIf internalCommand = SendIndividuallyShared.m_cmdInternalHalt Then
            WriteToLog("OutlookMessage", "Halt cmd from Outlook")
            ' Halt reuses the Cancel handler, so the saved state, recipient index and buttons
            ' change exactly as for a click.
            cmdCancel_Click(cmdCancel, New System.EventArgs())
        End If
    End Function

	 ''' <summary>
	 ''' Saves Cancelled and a RecipientIndex of -1 before asking the worker to stop. CancelAsync
	 ''' only raises a request that the running work has to notice, so the worker may still finish
	 ''' its current step.
	 ''' </summary>
	 Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		On Error GoTo PROC_ERR

		lblProgressValue.Text = "Cancelled"
		SaveSetting(m_appTitle, "SendIndividually", "SendState", "Cancelled")
		SaveSetting(m_appTitle, "SendIndividually", "RecipientIndex", -1)
		' The worker can be Nothing here, for example after a load in the Paused state, where
		' Cancel is enabled but no worker was created.
		If Not m_backgroundProcess Is Nothing Then m_backgroundProcess.CancelAsync()
		cmdPause.Enabled = False
		cmdResume.Enabled = False

PROC_EXIT:
		Exit Sub

PROC_ERR:
		Dim errString As String = "Error occurred.  Reason: " & Err.Description
		YSUtil_MsgBox(errString, MsgBoxResult.Ok, "SendIndividually.cmdCancel_Click")
		GoTo PROC_EXIT
    End Sub

    Private WithEvents m_backgroundProcess As System.ComponentModel.BackgroundWorker 

	''' <summary>
	''' Completed or Cancelled closes the form, which runs FormClosing and FormClosed and drops the
	''' shared fields. Any other state, Idle and Paused included, only hides the form so a running
	''' worker keeps going.
	''' </summary>
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		On Error GoTo PROC_ERR
		Dim state As String
		' Records how far the handler got for the error text: 2 at entry, 4 before Close, 6 before
		' Hide.
		Dim line As Integer = 2

        state = GetSetting(m_appTitle, "SendIndividually", "SendState", "Idle")
		If state = "Completed" Or state = "Cancelled" Then
			WriteToLog("cmdOK_Click", "SendStateOnExit: " & state)
			line = 4
			Close()
		Else
			line = 6
			Me.Hide()
		End If
PROC_EXIT:
		Exit Sub

PROC_ERR:
		Dim errString As String = "Error occurred at line " & CStr(line) & ".  Reason: " & Err.Description
		YSUtil_MsgBox(errString, , "SendIndividually.cmdOK")
		GoTo PROC_EXIT
	End Sub


	Private Sub cmdPause_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPause.Click
		On Error GoTo PROC_ERR

		' Paused is saved before cancellation is requested, and the buttons then leave Resume as
		' the only way forward.
		SaveSetting(m_appTitle, "SendIndividually", "SendState", "Paused")
		m_backgroundProcess.CancelAsync()
		lblProgressValue.Text = "Paused"
		cmdResume.Enabled = True
		cmdPause.Enabled = False

PROC_EXIT:
		Exit Sub

PROC_ERR:
		Dim errString As String = "Error occurred.  Reason: " & Err.Description
		YSUtil_MsgBox(errString, MsgBoxResult.Ok, "SendIndividually.cmdPause_Click")
		GoTo PROC_EXIT
	End Sub

	Private Sub cmdResume_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdResume.Click
		On Error GoTo PROC_ERR

        ' A worker still finishing its last recipient cannot run again yet. This raises before the
        ' state and the buttons change, and the error handler then reports it.
        If Not m_backgroundProcess Is Nothing AndAlso m_backgroundProcess.IsBusy Then Err.Raise(5, , "The last send has not stopped yet.")
		' Reached only when the busy check passed, so the state and buttons change only when a new
		' run is really about to start.
		SaveSetting(m_appTitle, "SendIndividually", "SendState", "Sending")

        lblProgressValue.Text = "Sending"
        cmdPause.Enabled = True
        cmdResume.Enabled = False
        WriteToLog("cmdResume_Click", "DoWork being called")

        ' A worker exists only if load found Sending or an earlier Resume created one; otherwise
        ' one is made here. The two flags are needed because ReportProgress and CancelAsync throw
        ' on a worker without them.
        If m_backgroundProcess Is Nothing Then
            ' Need to reinstantiate this task
            m_backgroundProcess = New System.ComponentModel.BackgroundWorker
            m_backgroundProcessCopy = m_backgroundProcess
            m_backgroundProcess.WorkerReportsProgress = True
            m_backgroundProcess.WorkerSupportsCancellation = True
        End If
        ' RunWorkerAsync throws on a busy worker, which the IsBusy check above rules out.
        m_backgroundProcess.RunWorkerAsync()
        WriteToLog("cmdResume_Click", "DoWork called")

PROC_EXIT:
        Exit Sub

PROC_ERR:
        Dim errString As String = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(errString, MsgBoxResult.Ok, "SendIndividually.cmdResume_Click")
        GoTo PROC_EXIT
	End Sub


	Private Sub frmBackgroundProgress_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		On Error GoTo PROC_ERR

		Dim state As String

		YSUtil_SetTheme(Me)
        WriteToLog("FormLoad", "Loading BackgroundSend")
        ' m_state is built only once per form. If Initialize or Load fails, the fields are cleared
        ' and the sub returns before any label or button is set.
        If m_state Is Nothing Then
            m_state = New CState()
            If Not m_state.Initialize() Then
                m_state = Nothing
                m_backgroundProcess = Nothing
                m_backgroundProcessCopy = Nothing
                Exit Sub
            End If

            If Not m_state.Load() Then
                m_state = Nothing
                m_backgroundProcess = Nothing
                m_backgroundProcessCopy = Nothing
                Exit Sub
            End If
        End If

        ' With no stored value the form treats the send as Idle.
        state = GetSetting(m_appTitle, "SendIndividually", "SendState", "Idle")
        Me.Text = "Sending..."
        lblCampaignValue.Text = ""

		' The campaign label uses the original mail's subject first, then campaignName, and
		' otherwise stays blank.
		If Not m_state.myOriginalMail Is Nothing Then
            lblCampaignValue.Text = m_state.myOriginalMail.Subject
        Else
            If m_state.campaignName <> "" Then
                lblCampaignValue.Text = m_state.campaignName
            End If
        End If
		lblProgressValue.Text = state

		lblEmailingValue.Text = ""
        ' All three buttons are enabled and then narrowed: Paused or Suspended keeps Cancel and
        ' Resume, and Sending keeps Cancel and Pause. Cancelled, Completed and Idle disable all
        ' three, and an unrecognised state leaves all three enabled.
        cmdCancel.Enabled = True
        cmdPause.Enabled = True
        cmdResume.Enabled = True
        If state = "Cancelled" Then
            cmdCancel.Enabled = False
            cmdPause.Enabled = False
            cmdResume.Enabled = False
        ElseIf state = "Completed" Then
            cmdCancel.Enabled = False
            cmdPause.Enabled = False
            cmdResume.Enabled = False
        ElseIf state = "Idle" Then
            cmdCancel.Enabled = False
            cmdPause.Enabled = False
            cmdResume.Enabled = False
        ElseIf state = "Paused" Then
            cmdPause.Enabled = False
        ElseIf state = "Sending" Then
            cmdResume.Enabled = False
        ElseIf state = "Suspended" Then
            cmdPause.Enabled = False
        End If

        WriteToLog("FormLoad", "State: Sending")
        ' Only Sending starts work at load, and each such load replaces the worker reference with
        ' a new instance.
        If state = "Sending" Then
            WriteToLog("FormLoad", "DoWork being called")
            m_backgroundProcess = New System.ComponentModel.BackgroundWorker
            m_backgroundProcess.WorkerReportsProgress = True
            m_backgroundProcess.WorkerSupportsCancellation = True
            m_backgroundProcessCopy = m_backgroundProcess
            m_backgroundProcess.RunWorkerAsync()
            WriteToLog("FormLoad", "DoWork called")

        End If

PROC_EXIT:
        Exit Sub

PROC_ERR:
        Dim errString As String = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(errString, , My.Application.Info.AssemblyName & ".Form_Load")
        GoTo PROC_EXIT
    End Sub

  Private Sub frmBackgroundProgress_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Cancel starts from the incoming value so an earlier cancel request is kept unless this
        ' handler sets it.
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        Dim bSuppressExit As Boolean = False

        ' While m_state reports Sending, a close by the user becomes a hide, so the worker and state
        ' survive. This checks m_state, not the saved setting. Shutdown and application exit close it.
        If Not m_state Is Nothing Then
            If m_state.SendState = "Sending" And UnloadMode = System.Windows.Forms.CloseReason.UserClosing Then
                Me.Hide()
                Cancel = True
                bSuppressExit = True
            End If
        End If
        ' A real close drops the state and both worker references so the next load rebuilds them.
        If Not bSuppressExit Then
            m_state = Nothing
            m_backgroundProcess = Nothing
            m_backgroundProcessCopy = Nothing

        End If
        eventArgs.Cancel = Cancel

    End Sub

    ''' <summary>
    ''' Clears the same fields again after every completed close, whatever FormClosing decided.
    ''' </summary>
    Private Sub frmBackgroundProgress_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        m_state = Nothing
        m_backgroundProcess = Nothing
        m_backgroundProcessCopy = Nothing
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread, so screen updates reach the form only through ProgressChanged.
    ''' </summary>
    Private Sub m_backgroundProcess_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles m_backgroundProcess.DoWork
        WriteToLog("DoWork", "DoWork being called")
        DoWork()
        WriteToLog("DoWork", "DoWork called")
    End Sub

    Private Sub m_backgroundProcess_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles m_backgroundProcess.ProgressChanged
        On Error GoTo PROC_ERR

        WriteToLog("ProgressChanged", "ProgressChanged event")
        ' UserState is expected to hold a CUIState; anything else raises an error that the handler
        ' reports in a message box.
        Dim state As CUIState = e.UserState
        lblCampaignValue.Text = m_state.campaignName
        lblEmailingValue.Text = state.lblEmailingValue
        lblProgressValue.Text = state.lblProgressValue
        lblSendingFrom.Text = state.lblSendingFrom

        ' Maximum and Minimum are set before Value because a Value outside the bar's range throws.
        ' For example, with a maximum of 10, a minimum of 0 and a value of 3, the log reads
        ' "Recipient #: 3 of 10".
        ProgressBar1.Maximum = state.progressBarMax
        ProgressBar1.Minimum = state.progressBarMin
        ProgressBar1.Value = state.progressBarValue
        ProgressBar1.Refresh()

        WriteToLog("ProgressChanged", "Emailing: " & lblEmailingValue.Text)
        WriteToLog("ProgressChanged", "Recipient #: " & CStr(ProgressBar1.Value) & " of " & CStr(ProgressBar1.Maximum))

PROC_EXIT:
        Exit Sub

PROC_ERR:
        Dim errString As String = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(errString, MsgBoxResult.Ok, "BackgroundSend.ProgressChanged")
        GoTo PROC_EXIT
    End Sub

    Private Sub m_backgroundProcess_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles m_backgroundProcess.RunWorkerCompleted
        On Error GoTo PROC_ERR
        WriteToLog("RunWorkerCompleted", "RunWorkerCompleted event")
        ' The branch follows m_state.SendState, not the saved setting, so the outcome depends on
        ' what the worker left in m_state.
        If m_state.SendState = "Paused" Then
            WriteToLog("RunWorkerCompleted", "Pausing operations...")
            lblCampaignValue.Text = m_state.campaignName
            lblEmailingValue.Text = ""
            lblProgressValue.Text = "Paused..."
            cmdPause.Enabled = False
            cmdResume.Enabled = True
        ElseIf m_state.SendState = "Cancelled" Then
            lblCampaignValue.Text = m_state.campaignName
            cmdCancel.Enabled = False
            cmdPause.Enabled = False
            cmdResume.Enabled = False
        Else
            lblCampaignValue.Text = m_state.campaignName
            lblEmailingValue.Text = ""
            lblProgressValue.Text = "Finished sending at " & Now
            ProgressBar1.Value = ProgressBar1.Maximum
            cmdCancel.Enabled = False
            cmdPause.Enabled = False
            cmdResume.Enabled = False
            Me.Text = "Complete"
            Show()
        End If

PROC_EXIT:
        Exit Sub

PROC_ERR:
        Dim errString As String = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(errString, MsgBoxResult.Ok, "BackgroundSend.RunWorkerCompleted")
        GoTo PROC_EXIT
    End Sub

End Class
