' A modal dialog asks which other column, if any, stands in for a given field and returns a
' bracketed substitution tag. The caller sets SubstitutionField and then calls ShowIt. ShowIt
' loads the localized strings, labels the form and fills both combo boxes. It then blocks on
' ShowDialog until cmdOK_Click builds the tag into m_myReplacement and closes the form, and ShowIt
' returns that field.
Option Strict Off
Option Explicit On

Imports ElnetoShared

Friend Class frmSubstituteColumns
    Inherits System.Windows.Forms.Form
    Private m_substitutionField As String
    ''' <summary>
    ''' Stays Nothing unless OK is clicked on this instance, so cancelling or closing the window
    ''' makes ShowIt return Nothing.
    ''' </summary>
    Private m_myReplacement As String
    Private m_langStrings As Generic.Dictionary(Of String, String)

    ''' <summary>
    ''' Must be set before ShowIt, because it names the title suffix, the label placeholder and the
    ''' column left out of both lists.
    ''' </summary>
    Public Property SubstitutionField() As String
        Get
            Return m_substitutionField
        End Get
        Set(ByVal Value As String)
            m_substitutionField = Value
        End Set
    End Property

    Public Function ShowIt() As String
        On Error GoTo ErrorHandler

        CYSUtil.YSUtil_LoadLanguageStrings(m_langStrings, "SendIndividually")

        SetControlsWithLocalStrings()

        ' This runs after SetControlsWithLocalStrings because that call overwrites Me.Text;
        ' appending earlier would be lost.
        Me.Text &= " " & m_substitutionField

        ' Every occurrence of the placeholder is replaced, ignoring case, because the count is -1
        ' and the compare is Text.
        Me.lblDirections1.Text = Replace(lblDirections1.Text, "<substituted name>", m_substitutionField, 1, -1, CompareMethod.Text)
        cboSubstitution1.Items.Clear()

        ' The field's own column is left out so it cannot stand in for itself. For example,
        ' "Column 3" leaves five columns plus the two fixed choices, and a field named outside
        ' these six keeps all six.
        If m_substitutionField <> "Column 1" Then
            cboSubstitution1.Items.Add("Column 1")
        End If
        If m_substitutionField <> "Column 2" Then
            cboSubstitution1.Items.Add("Column 2")
        End If
        If m_substitutionField <> "Column 3" Then
            cboSubstitution1.Items.Add("Column 3")
        End If

        If m_substitutionField <> "Column 4" Then
            cboSubstitution1.Items.Add("Column 4")
        End If
        If m_substitutionField <> "Column 5" Then
            cboSubstitution1.Items.Add("Column 5")
        End If
        If m_substitutionField <> "Column 6" Then
            cboSubstitution1.Items.Add("Column 6")
        End If

        cboSubstitution1.Items.Add("Leave it blank")
        cboSubstitution1.Items.Add("Do not send")
        ' "Customer" is set as typed text, not as a list item, so clicking OK untouched yields
        ' Default: "Customer".
        cboSubstitution1.Text = "Customer"

        cboSubstitution2.Items.Clear()
        If m_substitutionField <> "Column 1" Then
            cboSubstitution2.Items.Add("Column 1")
        End If
        If m_substitutionField <> "Column 2" Then
            cboSubstitution2.Items.Add("Column 2")
        End If
        If m_substitutionField <> "Column 3" Then
            cboSubstitution2.Items.Add("Column 3")
        End If

        If m_substitutionField <> "Column 4" Then
            cboSubstitution2.Items.Add("Column 4")
        End If
        If m_substitutionField <> "Column 5" Then
            cboSubstitution2.Items.Add("Column 5")
        End If
        If m_substitutionField <> "Column 6" Then
            cboSubstitution2.Items.Add("Column 6")
        End If

        cboSubstitution2.Items.Add("Leave it blank")
        cboSubstitution2.Items.Add("Do not send")
        ' With the second box left at "Leave it blank", the tag keeps a single default unless the
        ' user picks something else.
        cboSubstitution2.Text = "Leave it blank"

        Me.ShowDialog()

        Return m_myReplacement

ErrorHandler:
        ' On an error the message is shown and the function ends without a Return, so it yields
        ' Nothing.
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SendIndividually.frmSubstitute.ShowIt")

    End Function

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        On Error GoTo ErrorHandler

        ' Builds the tag from the first box. For example, field "Column 2" with "Column 4" gives
        ' [Substitute: Column 2, Default: "Column 4"], and "Leave it blank" gives Default: "".
        ' A different second choice follows as the value used when the column that the first names
        ' cannot be found: Default: "Column 4", "Customer". Doubled quotes put a literal quote in the tag.
        If cboSubstitution1.Text = "Leave it blank" Then
            m_myReplacement = "[Substitute: " & m_substitutionField & ", Default: """"]"
        ElseIf cboSubstitution1.Text = cboSubstitution2.Text Or cboSubstitution2.Text = "Leave it blank" Then
            m_myReplacement = "[Substitute: " & m_substitutionField & ", Default: """ & cboSubstitution1.Text & """]"
        Else
            m_myReplacement = "[Substitute: " & m_substitutionField & ", Default: """ & cboSubstitution1.Text & """, """ & cboSubstitution2.Text & """]"
        End If

        Me.Close()

        Exit Sub
ErrorHandler:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SendIndividually.frmSustitute.ShowIt")


    End Sub

    Private Sub frmSubstituteColumns_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        On Error GoTo ErrorHandler

        CYSUtil.YSUtil_SetTheme(Me)

        Exit Sub
ErrorHandler:
        MsgBox("Error occurred.  Reason: " & Err.Description, , "SendIndividually.frmSubstituteColumns_Load")
    End Sub

    ''' <summary>
    ''' This reads keys 29 to 34 from the dictionary filled by YSUtil_LoadLanguageStrings, so it
    ''' must run after that load.
    ''' </summary>
    Private Sub SetControlsWithLocalStrings()
        Me.Text = CYSUtil.YSUtil_GetHelpForControl(m_langStrings, CStr(29))
        Me.framePersonalize.Text = CYSUtil.YSUtil_GetHelpForControl(m_langStrings, CStr(30))
        Me.lblDirections1.Text = CYSUtil.YSUtil_GetHelpForControl(m_langStrings, CStr(31))
        Me.lblDirections2.Text = CYSUtil.YSUtil_GetHelpForControl(m_langStrings, CStr(32))
        Me.lblInstructions.Text = CYSUtil.YSUtil_GetHelpForControl(m_langStrings, CStr(33))
        Me.cmdOK.Text = CYSUtil.YSUtil_GetHelpForControl(m_langStrings, CStr(34))
    End Sub
End Class
