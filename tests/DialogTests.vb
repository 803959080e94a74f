''' <summary>
''' The compose side's dialogs, driven as a user would: a timer ticks inside the modal loop, finds the open dialog,
''' reads what it shows and chooses, clicks or closes; after five seconds it gives up and closes the dialog.
''' </summary>
Public Class DialogTests

    ''' <summary>Runs show, handing the dialog of type T to act once it is open, and returns show's answer. Fails if act
    ''' failed, a message box came up or the dialog had to be closed by the give-up.</summary>
    Private Shared Function Drive(Of T As Form, R)(ByVal show As Func(Of R), ByVal act As Action(Of T)) As R
        ' The start time lets the Tick handler give up once five seconds have passed.
        Dim started As DateTime = Now
        ' The acted flag makes act run once although the timer keeps ticking; gaveUp records
        ' whether the give-up found the dialog still open.
        Dim acted As Boolean = False, gaveUp As Boolean = False
        ' An exception in act is kept here rather than thrown inside the Tick handler, so that it
        ' can be rethrown once show returns.
        Dim failure As Exception = Nothing
        Dim answer As R
        ' The closer collects the caption of each message box that comes up; the list must stay
        ' empty.
        Using closer As New MessageBoxCloser, timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    ' Only a visible form of type T counts, so a dialog that is created but not
                    ' yet shown is left alone.
                    Dim dialog As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible)
                    If dialog IsNot Nothing AndAlso Not acted Then
                        acted = True
                        Try
                            act(dialog)
                        Catch ex As Exception
                            failure = ex
                            ' Closing the dialog ends its modal loop, so show returns and the
                            ' failure can be rethrown.
                            dialog.Close()
                        End Try
                    ElseIf (Now - started).TotalSeconds > 5 Then
                        timer.Stop()
                        ' When no dialog is open at the give-up, for example because act closed it
                        ' normally, gaveUp stays False and nothing fails.
                        gaveUp = dialog IsNot Nothing
                        If gaveUp Then dialog.Close()
                    End If
                End Sub
            timer.Start()
            ' show blocks in the dialog's modal loop, and the timer's ticks run inside that loop
            ' on this same thread.
            answer = show()
            timer.Stop()
            If failure IsNot Nothing Then Throw failure
            Assert.Empty(closer.Captions)
        End Using
        Assert.True(acted, "the dialog never opened")
        Assert.False(gaveUp, "the dialog stayed open")
        Return answer
    End Function

    ' choice Nothing: the user closes the dialog without OK; second Nothing: the second box as it opens.
    <Theory>
    <InlineData("Last Name", Nothing, "[Substitute: First Name, Default: ""Last Name""]")>
    <InlineData("Leave it blank", Nothing, "[Substitute: First Name, Default: """"]")>
    <InlineData("Company Name", "Friend", "[Substitute: First Name, Default: ""Company Name"", ""Friend""]")>
    <InlineData(Nothing, Nothing, Nothing)>
    Public Sub Substitute_OffersTheOtherFieldsAndReturnsTheTag(ByVal choice As String, ByVal second As String, ByVal expected As String)
        ' The array starts empty, so if act never ran, the final assertion fails with an empty
        ' list.
        Dim seen As String() = {}
        Using dialog As New frmSubstitute With {.SubstitutionField = "First Name"}
            Assert.Equal(expected, Drive(Of frmSubstitute, String)(Function() dialog.ShowIt(False),
                Sub(d)
                    seen = {d.Text, d.lblDirections1.Text}.Concat(d.cboSubstitution1.Items.Cast(Of String)()).ToArray()
                    ' The single-line If puts all three statements in the Else branch; a Nothing
                    ' second keeps the second box's current text, while "Company Name" with
                    ' "Friend" yields a tag with two defaults.
                    If choice Is Nothing Then d.Close() Else d.cboSubstitution1.Text = choice : d.cboSubstitution2.Text = If(second, d.cboSubstitution2.Text) : d.cmdOK.PerformClick()
                End Sub))
        End Using
        ' The field being substituted, First Name, is left out of its own offers, which end with
        ' Leave it blank and Do not send.
        Assert.Equal({"Insert First Name",
                      "If the First Name cannot be be found for some reason, then substitute the following text instead:",
                      "Last Name", "Company Name", "Leave it blank", "Do not send"}, seen)
    End Sub

    ''' <summary>
    ''' This test has the same pattern over columns, and Column 2 leaves Columns 1 and 3 to 6 plus
    ''' the two fixed choices.
    ''' </summary>
    <Theory>
    <InlineData("Customer", Nothing, "[Substitute: Column 2, Default: ""Customer""]")>
    <InlineData("Leave it blank", Nothing, "[Substitute: Column 2, Default: """"]")>
    <InlineData("Column 4", "Customer", "[Substitute: Column 2, Default: ""Column 4"", ""Customer""]")>
    <InlineData(Nothing, Nothing, Nothing)>
    Public Sub SubstituteColumns_OffersTheOtherColumnsAndReturnsTheTag(ByVal choice As String, ByVal second As String, ByVal expected As String)
        Dim seen As String() = {}
        Using dialog As New frmSubstituteColumns With {.SubstitutionField = "Column 2"}
            Assert.Equal(expected, Drive(Of frmSubstituteColumns, String)(Function() dialog.ShowIt(),
                Sub(d)
                    seen = {d.Text, d.lblDirections1.Text}.Concat(d.cboSubstitution1.Items.Cast(Of String)()).ToArray()
                    If choice Is Nothing Then d.Close() Else d.cboSubstitution1.Text = choice : d.cboSubstitution2.Text = If(second, d.cboSubstitution2.Text) : d.cmdOK.PerformClick()
                End Sub))
        End Using
        Assert.Equal({"Insert Column 2",
                      "If the Column 2 cannot be be found for some reason, then substitute the following text instead:",
                      "Column 1", "Column 3", "Column 4", "Column 5", "Column 6", "Leave it blank", "Do not send"}, seen)
    End Sub

    ' button: 0 Outlook contacts, 1 Excel spreadsheet, 2 Cancel.
    <Theory>
    <InlineData(0, DialogResult.Yes)>
    <InlineData(1, DialogResult.No)>
    <InlineData(2, DialogResult.Cancel)>
    Public Sub SourceRecipients_AnswersByItsButtons(ByVal button As Integer, ByVal expected As DialogResult)
        Dim seen As String() = {}
        Using dialog As New frmSourceRecipients
            Assert.Equal(expected, Drive(Of frmSourceRecipients, DialogResult)(Function() dialog.ShowDialog(),
                Sub(d)
                    seen = {d.Text, d.Label1.Text, d.btnOutlookContacts.Text, d.btnExcelSpreadsheet.Text, d.btnCancel.Text}
                    ' The index picks a button: 0, 1 and 2 answer Yes, No and Cancel, as the
                    ' InlineData rows expect.
                    Call {d.btnOutlookContacts, d.btnExcelSpreadsheet, d.btnCancel}(button).PerformClick()
                End Sub))
        End Using
        Assert.Equal({"Where To Get Recipients", "Will you be using Outlook Contacts or an Excel spreadsheet?",
                      "&Outlook Contacts", "&Excel Spreadsheet", "&Cancel"}, seen)
    End Sub

    <Fact>
    Public Sub Progress_ShowsItsStringsAndDoneClosesIt()
        Using closer As New MessageBoxCloser, dialog As New frmProgress
            ' Show is not modal, so the test acts on the form directly without Drive.
            dialog.Show()
            Assert.Equal({"Loading Email Addresses", "Processing"}, {dialog.Text, dialog.lblProcessing.Text})
            ' Done must both hide the form and take it out of Application.OpenForms.
            dialog.Done()
            Assert.False(dialog.Visible)
            Assert.DoesNotContain(dialog, Application.OpenForms.Cast(Of Form)())
            Assert.Empty(closer.Captions)
        End Using
    End Sub
End Class
