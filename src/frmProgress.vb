' Shows a progress window that is themed and given localized caption and label text from the
' "SendIndividually" strings when it loads, and closes when Done is called.
Imports ElnetoShared.CYSUtil

Friend Class frmProgress
	Inherits System.Windows.Forms.Form
	' - - - - - - - - - - - - - - - - - - - - - - - - - - - ' 
	Dim m_langStrings As Dictionary(Of String, String)

	Public Sub Done()
		Me.Close()
	End Sub
	' - - - - - - - - - - - - - - - - - - - - - - - - - - - ' 
	Private Sub frmProgress_Load(pSender As System.Object, pe As System.EventArgs) Handles MyBase.Load

		' Any failure in theming, string loading or control setup jumps to the trap, which reports
		' the error and leaves the form open with whatever was already applied.
		On Error GoTo LocalErrorTrap

		YSUtil_SetTheme(Me)

		' Strings must be loaded before SetControlsWithLocalStrings, which reads them from
		' m_langStrings.
		YSUtil_LoadLanguageStrings(m_langStrings, "SendIndividually")

		SetControlsWithLocalStrings()

		Exit Sub
LocalErrorTrap:
		MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "SendIndividually.frmProgress_Load")
		Exit Sub
	End Sub
	' - - - - - - - - - - - - - - - - - - - - - - - - - - - ' 
	Private Sub SetControlsWithLocalStrings()

		' Keys 17 and 18 select this form's caption and label text.
		Me.Text = YSUtil_GetHelpForControl(m_langStrings, 17)

		lblProcessing.Text = YSUtil_GetHelpForControl(m_langStrings, 18)
	End Sub
End Class
