' Builds a bracketed placeholder that tells a mail merge what to insert for a field and which
' fallback values to use. Set SubstitutionField before calling ShowIt, because it sets the title,
' the directions text and which choices appear. ShowIt loads the localized strings, fills both
' combo boxes and blocks on ShowDialog. The OK handler then writes the placeholder into
' m_myReplacement, which ShowIt returns once the dialog closes.
Imports ElnetoShared.CYSUtil

Friend Class frmSubstitute

    ''' <summary>
    ''' Compared literally with "First Name", "Last Name" and "Company Name" so that a field is
    ''' never offered as its own fallback.
    ''' </summary>
    Private m_substitutionField As String
    ''' <summary>
    ''' Built only by cmdOK_Click, so ShowIt returns it unset if the dialog is closed without OK.
    ''' </summary>
    Private m_myReplacement As String
    Private m_result As MsgBoxResult
    ''' <summary>
    ''' Filled from the "SendIndividually" strings and looked up by numeric keys turned into
    ''' strings.
    ''' </summary>
    Private m_langStrings As Dictionary(Of String, String)

    Public Property SubstitutionField() As String
        Get
            Return m_substitutionField
        End Get
        Set(ByVal Value As String)
            m_substitutionField = Value
        End Set
    End Property

    ''' <summary>
    ''' On an error the message box is shown and the function ends without assigning a return value.
    ''' </summary>
    Public Function ShowIt(ByRef usingWordAsEditor As Boolean) As String

        On Error GoTo ErrorHandler

        ' Must run first, since SetControlsWithLocalStrings and the combo filling both read these
        ' strings.
        YSUtil_LoadLanguageStrings(m_langStrings, "SendIndividually")

        SetControlsWithLocalStrings()

        ' Comes after SetControlsWithLocalStrings because that call overwrites Me.Text.
        Me.Text &= " " & m_substitutionField

        ' Start 1 and count -1 replace every occurrence, and the text comparison ignores case.
        lblDirections1.Text = Replace(lblDirections1.Text, "<substituted name>", m_substitutionField, 1, -1, CompareMethod.Text)

        'Fill combos with choises
        cboSubstitution1.Items.Clear()

        ' For "First Name", entry 24 is skipped, so the list holds entries 25, 26, 27 and 28.
        If m_substitutionField <> "First Name" Then
            cboSubstitution1.Items.Add(YSUtil_GetHelpForControl(m_langStrings, CStr(24)))
        End If
        If m_substitutionField <> "Last Name" Then
            cboSubstitution1.Items.Add(YSUtil_GetHelpForControl(m_langStrings, CStr(25)))
        End If

        If m_substitutionField <> "Company Name" Then
            cboSubstitution1.Items.Add(YSUtil_GetHelpForControl(m_langStrings, CStr(26)))
        End If

        cboSubstitution1.Items.Add(YSUtil_GetHelpForControl(m_langStrings, CStr(27)))
        cboSubstitution1.Items.Add(YSUtil_GetHelpForControl(m_langStrings, CStr(28)))
        ' Text is assigned directly, so entry 26 shows even when it was left out of the list for
        ' "Company Name".
        cboSubstitution1.Text = YSUtil_GetHelpForControl(m_langStrings, CStr(26))

        cboSubstitution2.Items.Clear()

        If m_substitutionField <> "First Name" Then
            cboSubstitution2.Items.Add(YSUtil_GetHelpForControl(m_langStrings, CStr(24)))
        End If
        If m_substitutionField <> "Last Name" Then
            cboSubstitution2.Items.Add(YSUtil_GetHelpForControl(m_langStrings, CStr(25)))
        End If

        If m_substitutionField <> "Company Name" Then
            cboSubstitution2.Items.Add(YSUtil_GetHelpForControl(m_langStrings, CStr(26)))
        End If

        cboSubstitution2.Items.Add(YSUtil_GetHelpForControl(m_langStrings, CStr(27)))
        cboSubstitution2.Items.Add(YSUtil_GetHelpForControl(m_langStrings, CStr(28)))

        ' The second box starts on entry 27, so by default the two choices differ.
        cboSubstitution2.Text = YSUtil_GetHelpForControl(m_langStrings, CStr(27))

        Me.TopLevel = True
        ' Load fires here and applies the theme after the texts above are already set.
        Me.ShowDialog()

        ShowIt = m_myReplacement
        Me.Close()
        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SendIndividually.frmSubstitute.ShowIt")

    End Function

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        On Error GoTo ErrorHandler

        ' Checks the literal English text rather than a localized string; this gives, for example,
        ' [Substitute: Last Name, Default: ""].
        If cboSubstitution1.Text = "Leave it blank" Then
            m_myReplacement = "[Substitute: " & m_substitutionField & ", Default: """"]"
        ElseIf cboSubstitution1.Text = cboSubstitution2.Text Or cboSubstitution2.Text = "Leave it blank" Then
            m_myReplacement = "[Substitute: " & m_substitutionField & ", Default: """ & cboSubstitution1.Text & """]"
        Else
            ' A different second choice follows as the value used when the field that the first names
            ' cannot be found: [Substitute: First Name, Default: "Company Name", "Friend"].
            m_myReplacement = "[Substitute: " & m_substitutionField & ", Default: """ & cboSubstitution1.Text & """, """ & cboSubstitution2.Text & """]"
        End If
        m_result = MsgBoxResult.Ok
        Me.Close()
        Exit Sub

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SendIndividually.frmSustitute.ShowIt")

    End Sub

    Private Sub frmSubstitute_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Cancel is read and written back unchanged, so the close always goes ahead.
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        m_result = MsgBoxResult.Cancel
        eventArgs.Cancel = Cancel
    End Sub

    Private Declare Function SetForegroundWindow Lib "user32" (ByVal hWnd As Integer) As Integer

    Private Sub frmSubstitute_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        On Error GoTo ErrorHandler

        YSUtil_SetTheme(Me)

        Exit Sub

ErrorHandler:
        MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "SendIndividually.frmSubstitute_Load")
    End Sub

    ''' <summary>
    ''' Keys 29 to 34 map in order to the title, frame, two direction labels, instructions and OK
    ''' button.
    ''' </summary>
    Private Sub SetControlsWithLocalStrings()
        Me.Text = YSUtil_GetHelpForControl(m_langStrings, CStr(29))
        framePersonalize.Text = YSUtil_GetHelpForControl(m_langStrings, CStr(30))
        lblDirections1.Text = YSUtil_GetHelpForControl(m_langStrings, CStr(31))
        lblDirections2.Text = YSUtil_GetHelpForControl(m_langStrings, CStr(32))
        lblInstructions.Text = YSUtil_GetHelpForControl(m_langStrings, CStr(33))
        cmdOK.Text = YSUtil_GetHelpForControl(m_langStrings, CStr(34))
    End Sub
End Class
