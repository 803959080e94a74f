' Themes the form on load, loads the "SendIndividually" language strings, and fills the caption, a
' label and three buttons with text from them, in the same order as the progress form.
Imports ElnetoShared.CYSUtil

Friend Class frmSourceRecipients
	' - - - - - - - - - - - - - - - - - - - - - - - - - - - ' 
	Dim m_langStrings As Dictionary(Of String, String)

	Private Sub frmSourceRecipients_Load(pSender As System.Object, pe As System.EventArgs) Handles MyBase.Load

		' On failure the trap shows the error and exits, so the form still opens, possibly with
		' untranslated captions.
		On Error GoTo LocalErrorTrap

		YSUtil_SetTheme(Me)

		' Loading must precede SetControlsWithLocalStrings, which reads m_langStrings.
		YSUtil_LoadLanguageStrings(m_langStrings, "SendIndividually")

		SetControlsWithLocalStrings()

		Exit Sub
LocalErrorTrap:
		MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "SendIndividually.frmSourceRecipients_Load")
		Exit Sub
	End Sub
	' - - - - - - - - - - - - - - - - - - - - - - - - - - - ' 
	Private Sub SetControlsWithLocalStrings()

		' Keys 19 through 23 map, in order, to caption, label, and the three buttons.
		Me.Text = YSUtil_GetHelpForControl(m_langStrings, 19)

		Label1.Text = YSUtil_GetHelpForControl(m_langStrings, 20)

		btnOutlookContacts.Text = YSUtil_GetHelpForControl(m_langStrings, 21)

		btnExcelSpreadsheet.Text = YSUtil_GetHelpForControl(m_langStrings, 22)

		btnCancel.Text = YSUtil_GetHelpForControl(m_langStrings, 23)
	End Sub
End Class
