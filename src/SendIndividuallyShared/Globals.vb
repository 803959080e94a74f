Option Compare Text

Imports ElnetoShared

Namespace SendIndividuallyShared
Public Module Globals
    ' Common startup variables
    ' This add-in's ID
    Public Const m_addInId As Integer = 38

    'Registry section for this add-in
    Public Const m_section As String = "SendIndividually"

    'parent Elneto registry section
    Public Const m_elnetoSection = "ElnetoSoftware"
    Public Const m_friendlyName As String = "Send Individually"


    ' Global variables
    Public m_doNotSend As Boolean
    Public m_engine As ElnetoInterfaceEngine.IEngineAPI
    Public Const m_sendStateSending As String = "Sending"
    Public Const m_sendStateCancelled As String = "Cancelled"
    Public Const m_sendStatePaused As String = "Paused"
    Public Const m_sendStateSuspended As String = "Suspended"
    Public Const m_sendStateCompleted As String = "Completed"
    Public Const m_sendStateIdle As String = "Idle"

    'Send Button ID
    Private Const m_cmdSendButtonId As Integer = 2617
    'Send from x menu
    Private Const m_cmdSendFromAccountsButtonId As Integer = 5469
    Private Const m_cmdSend2007 As Integer = 3037

    ' Internal state ConstCommand IDs
    '   these correspond to the main.html file
    Public Const m_cmdInternalShow As Integer = 1
    Public Const m_cmdInternalPause As Integer = 2
    Public Const m_cmdInternalResume As Integer = 3
    Public Const m_cmdInternalHalt As Integer = 4

    ' Execute a system command to open a program/file
    ' Returns true if successful
    ' Errors are handled in this routine
    Private Const ERROR_FILE_NOT_FOUND As Short = 2
    Private Const ERROR_PATH_NOT_FOUND As Short = 3
    Private Const ERROR_BAD_FORMAT As Short = 11
    Private Const SE_ERR_ACCESSDENIED As Short = 5
    Private Const SE_ERR_ASSOCINCOMPLETE As Short = 27
    Private Const SE_ERR_DDEBUSY As Short = 30
    Private Const SE_ERR_DDEFAIL As Short = 29
    Private Const SE_ERR_DDETIMEOUT As Short = 28
    Private Const SE_ERR_DLLNOTFOUND As Short = 32
    Private Const SE_ERR_FNF As Short = 2
    Private Const SE_ERR_NOASSOC As Short = 31
    Private Const SE_ERR_PNF As Short = 3
    Private Const SE_ERR_OOM As Short = 8
    Private Const SE_ERR_SHARE As Short = 26

    Private Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" _
     (ByVal hWnd As Integer,
     <System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.VBByRefStr)>
       ByRef lpOperation As String,
     <System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.VBByRefStr)>
       ByRef lpFile As String,
     <System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.VBByRefStr)>
       ByRef lpParameters As String,
     <System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.VBByRefStr)>
       ByRef lpDirectory As String,
     ByVal nShowCmd As Integer) As Integer
    Public Function Execute(exeFile As String) As Boolean
        On Error GoTo ErrorHandler
        Dim retValue As Boolean
        Dim hWndDesktop As Integer
        Dim retVal As Integer
        Dim operation As String
        Dim errorStr As String
        Dim lpsParameters As String
        Dim lpsDirectory As String


        'initialise return value as a failure
        retValue = False

        'Setup the executeine and parameters
        operation = "OPEN"

        hWndDesktop = 0
        'no parms
        lpsParameters = ""
        'Default directory 
        lpsDirectory = ""
        retVal = ShellExecute(hWndDesktop, operation, exeFile, lpsParameters, lpsDirectory, 0)

        'above does the actual process starting executeine
        'Inspect the return value to ensure the executeine started 
        'else interpret the returned error code and display message or take action

        WriteToLog(
            NameOf(Execute),
            "Starting " & exeFile & ": " & retVal
        )


        'Less than/= 32 is failure instead use constants instead to compare
        'values
        If retVal < 0 Or retVal > 32 Then
            Return True
        End If

        'Use a select case statement to interpret returned error code 
        'Display as an error msg  
        Select Case retVal
            Case 0
                errorStr = "Out of memory."
            Case SE_ERR_FNF
                errorStr = "File not found."
            Case SE_ERR_PNF
                errorStr = "Path not found."
            Case ERROR_BAD_FORMAT
                errorStr = "The executable file is invalid or corrupt."
            Case SE_ERR_ACCESSDENIED
                errorStr = "Path/file access error."
            Case SE_ERR_ASSOCINCOMPLETE
                errorStr = "This file type does not have a valid file association."
            Case SE_ERR_DDEBUSY
                errorStr = "The file could not be opened because the target application is busy. Please try again in a moment."
            Case SE_ERR_DDEFAIL
                errorStr = "The file could not be opened because the DDE transaction failed. Please try again in a moment."
            Case SE_ERR_DDETIMEOUT
                errorStr = "The file could not be opened due to time out. Please try again in a moment."
            Case SE_ERR_DLLNOTFOUND
                errorStr = "The specified dynamic-link library was not found."
            Case SE_ERR_NOASSOC
                errorStr = "No application is associated with this file type."
            Case SE_ERR_OOM
                errorStr = "Out of memory."
            Case SE_ERR_SHARE
                errorStr = "A sharing violation occurred."
            Case Else
                errorStr = "An error occurred occurred whilst trying to run the selected file."
        End Select
        MsgBox("Error: " & errorStr & vbCrLf & vbCrLf & "Trying to execute " & exeFile, , m_friendlyName)

        WriteToLog(
            NameOf(Execute),
            "Error occurred: " & errorStr
        )

        Call CYSUtil.YSUtil_MsgBox("Error occurred processing: " & exeFile, vbOKOnly, NameOf(SendIndividually) & "." & NameOf(Execute))
        Return False

ErrorHandler:
        WriteToLog(
            NameOf(Execute),
            "Error occurred.  Reason: " + Err().Description
        )
        ' ignore runtime errors and return false
        Call CYSUtil.YSUtil_MsgBox("Error occurred processing: " & exeFile, vbOKOnly, NameOf(SendIndividually) & "." & NameOf(Execute))
        Return retValue
    End Function

    Public Function MyReplace(bodyText As String,
                               substitutionList As System.Xml.XmlNodeList,
                               usingPlainText As Boolean,
                               Optional mailItem As Object = Nothing) As String
        On Error GoTo errHandler
        Dim counter As Integer
        Dim myStartPos, myEndPos, defaultStartPos, defaultEndPos As Integer
        Dim defaultText, myKeyword, myText As String
        Dim startPos, endPos As Integer
        Dim mySubstitutionText As String
        Dim preText As String
        Dim postText As String
        Dim i As Integer
        Dim lineNo As Integer = 2
        Dim foundKeyword As Boolean
        Dim subNode As System.Xml.XmlNode
        Dim substitution, keyvalue As String
        Dim fallbackText As String
        Dim defaultParts As String()

        mySubstitutionText = ""
        m_doNotSend = False

        myText = bodyText

        startPos = MyInStr(1, myText, "[Substitute", CompareMethod.Text)
        Do While startPos > 0
            lineNo = 4

            ' Firstly decode what the substitution item is
            ' retrieve the keyword
            myStartPos = InStr(startPos, myText, "Substitute:", CompareMethod.Text) + Len("Substitute:")
            myEndPos = InStr(myStartPos + 1, myText, ",", CompareMethod.Text)
            myKeyword = Trim(Mid(myText, myStartPos, myEndPos - myStartPos))
            myKeyword = StripHTML(myKeyword)

            WriteToLog(
                NameOf(MyReplace),
                "*** Now working with keyword: " + myKeyword
            )


            'Determine the default value
            lineNo = 6
            defaultStartPos = InStr(myEndPos, myText, "Default:", CompareMethod.Text) + Len("Default:")
            WriteToLog(
                NameOf(MyReplace),
                "*** defaultStartPos: " + CStr(defaultStartPos)
            )

            endPos = InStr(defaultStartPos, myText, "]", CompareMethod.Text)
            WriteToLog(
                NameOf(MyReplace),
                "*** endPos: " + CStr(endPos)
            )

            defaultText = Trim(Mid(myText, defaultStartPos, endPos - defaultStartPos))
            WriteToLog(
                NameOf(MyReplace),
                "*** defaultText: " + defaultText
            )

            'replace smart quotes
            defaultText = StripHTML(defaultText)
            lineNo = 608
            defaultText = Replace(defaultText, "&#8220;", """")
            defaultText = Replace(defaultText, "&#8221;", """")
            defaultText = Replace(defaultText, "&quot;", """")
            defaultText = Replace(defaultText, ChrW(8220), """")
            defaultText = Replace(defaultText, ChrW(8221), """")

            WriteToLog(
                NameOf(MyReplace),
                "*** Now working with default: " + defaultText
            )

            lineNo = 610
            defaultStartPos = InStr(1, defaultText, """", CompareMethod.Text)
            If defaultStartPos = 0 Then
                defaultStartPos = InStr(1, defaultText, Chr(147), CompareMethod.Text)
                If defaultStartPos = 0 Then
                    'since test for Chr(147) failed, now see of Chr(148) is there.  Apparently Chr(147) and Chr(148) are interchangeable!
                    defaultStartPos = InStr(1, defaultText, Chr(148), CompareMethod.Text)
                End If
                defaultEndPos = InStr(defaultStartPos + 1, defaultText, Chr(148), CompareMethod.Text)

            Else
                defaultEndPos = InStr(defaultStartPos + 1, defaultText, """", CompareMethod.Text)
            End If

            ' A second quoted value, as in Default: "Company Name", "Friend", is used when the field that
            ' the first names cannot be found.
            defaultParts = Split(defaultText, """")
            fallbackText = ""
            If UBound(defaultParts) >= 4 Then
                fallbackText = Trim(defaultParts(3))
            End If

            lineNo = 612
            If defaultStartPos = 0 Or defaultEndPos = 0 Then
                defaultText = ""

            Else
                WriteToLog(
                    NameOf(MyReplace),
                    "*** DefaultStartPos: " + CStr(defaultStartPos) + "; DefaultEndPos: " + CStr(defaultEndPos)
                )


                defaultText = Trim(Mid(defaultText, defaultStartPos + 1, defaultEndPos - defaultStartPos - 1))

            End If


            WriteToLog(
                NameOf(MyReplace),
                "*** Now working with default: " + defaultText
            )


            lineNo = 614
            If defaultText = """" Then
                defaultText = ""
            ElseIf defaultText = Chr(148) & "" Then
                defaultText = ""
            End If


            'Now decode what the keyword value is
            foundKeyword = False
            WriteToLog(
                NameOf(MyReplace),
                "*** Keyword Value: " + myKeyword
            )


            For i = 0 To substitutionList.Count - 1

                subNode = substitutionList.Item(i)
                substitution = subNode.Attributes.Item(0).InnerText
                keyvalue = subNode.Value
                If keyvalue = "" Then
                    keyvalue = subNode.InnerText
                End If


                If Left(keyvalue, 5) Like "CDATA" Then
                    keyvalue = Mid(keyvalue, 7, Len(keyvalue) - 7)
                End If

                WriteToLog(
                    NameOf(MyReplace),
                    "*** Substitution Inner Text: " + subNode.InnerText
                )

                WriteToLog(
                    NameOf(MyReplace),
                    "*** Substitution Keyword: " + substitution + "; Value: " + keyvalue
                )

                If substitution.Equals(myKeyword, StringComparison.CurrentCultureIgnoreCase) Then

                    'retrieval of keyword value succeeded, not get the value
                    If keyvalue = "" Then
                        mySubstitutionText = (defaultText)
                        'check for having the default text value being 'Do not Send'
                        If defaultText = "Do not send" Then
                            m_doNotSend = True
                            Exit For
                        End If
                    Else

                        mySubstitutionText = keyvalue
                    End If

                    foundKeyword = True
                    Exit For
                End If

                subNode = Nothing
            Next

            If Not foundKeyword Then

                'retrieval of keyword value failed, use the default value
                mySubstitutionText = defaultText
                'check for having the default text value being 'Do not Send'
                If defaultText = "Do not send" Then
                    m_doNotSend = True
                End If


            End If


            'If no object to replace with then section is to be discarded

            If (m_doNotSend) Then
                WriteToLog(
                    NameOf(MyReplace),
                    "Default 'Do not send' activated...not sending"
                )

                Return ""
            End If

            WriteToLog(
                NameOf(MyReplace),
                "Considering " + mySubstitutionText
            )

            If My.Computer.FileSystem.FileExists(mySubstitutionText) Then

                If Not mailItem Is Nothing Then
                    WriteToLog(
                        NameOf(MyReplace),
                        "File found, adding file: " + mySubstitutionText
                    )

                    ' we have a file, so add it to the mail item
                    lineNo = 100
                    Call mailItem.Attachments.Add(mySubstitutionText)
                    mySubstitutionText = ""
                    defaultText = ""
                End If
            End If

            If (Trim(mySubstitutionText) = "") Then
                mySubstitutionText = defaultText
            End If

            ' With a second value the default names a field: that field's value, or the second value.
            If fallbackText <> "" And (Not foundKeyword Or Trim(keyvalue) = "") Then
                mySubstitutionText = MyReplace("[Substitute: " & defaultText & ", Default: """ & fallbackText & """]", substitutionList, usingPlainText, mailItem)
                If (m_doNotSend) Then
                    Return ""
                End If
            End If

            WriteToLog(
                NameOf(MyReplace),
                "startPos: " + CStr(startPos)
            )

            WriteToLog(
                NameOf(MyReplace),
                "endPos: " + CStr(endPos)
            )

            WriteToLog(
                NameOf(MyReplace),
                "mySubstitutionText: " + mySubstitutionText
            )

            'Now do the substitution
            lineNo = 10
            preText = Mid(myText, 1, startPos - 1)
            lineNo = 12
            postText = Mid(myText, endPos + 1, Len(myText) - endPos)
            lineNo = 14
            myText = preText + mySubstitutionText + postText

            'now get the position of the next substitution section
            lineNo = 16
            counter = (Len(preText) + Len(mySubstitutionText)) + 1
            startPos = MyInStr(counter, myText, "[Substitute", CompareMethod.Text)
        Loop
        Return myText

errHandler:
        WriteToLog(
            NameOf(MyReplace),
            "Error occurred at line " + CStr(lineNo) + ".  Reason: " + Err().Description
        )

        Call CYSUtil.YSUtil_MsgBox("Error occurred at line " & CStr(lineNo) & ".  Reason: " & Err().Description,
                                   MsgBoxResult.Ok,
                                   NameOf(SendIndividually) & "." & NameOf(MyReplace))
        Return myText
    End Function

    Private Function MyInStr(ByRef startPos As Integer, ByRef myText As String, ByRef searchfor As String, ByRef compareType As CompareMethod) As Integer
        Dim firstChar, rest As String
        Dim restPos As Integer
        MyInStr = 0

        'get the first char
        firstChar = Left(searchfor, 1)

        'get the rest of the searchfor string
        rest = Right(searchfor, Len(searchfor) - 1)

        'now do the search
        restPos = InStr(startPos, myText, rest, compareType)

        'now we have the end
        Do While restPos > 0
            'now go back and find the first char; only markup may stand between it and the rest,
            'else the rest is an ordinary word and the search goes on after it
            MyInStr = InStrRev(myText, firstChar, restPos, compareType)
            If MyInStr >= startPos AndAlso StripHTML(Mid(myText, MyInStr, restPos - MyInStr)) = firstChar Then
                Exit Function
            End If
            restPos = InStr(restPos + 1, myText, rest, compareType)
        Loop
        MyInStr = 0
    End Function

    ' Function name:    StripHTML
    ' Parameters:    HTML text (string)
    ' Returns:      Stripped text (string)
    ' Processing:      Loop through the string and remove any characters
    '           within  a < and >  including the marker characters
    ' Date:       20061018

    Private Function StripHTML(ByRef htmlText As String) As String
        On Error GoTo errHandler
        Dim firstPart, lastPart As String
        Dim startPos, endPos As Integer
        Dim myStr As String

        myStr = Replace(htmlText, vbCr, "", , , CompareMethod.Text)
        myStr = Replace(myStr, vbLf, " ", , , CompareMethod.Text)
        startPos = InStr(1, myStr, "<", CompareMethod.Text)

        Do While startPos > 0
            'find the closing tag    
            endPos = InStr(startPos, myStr, ">", CompareMethod.Text)
            If endPos = 0 Then
                Exit Do
            End If
            firstPart = Mid(myStr, 1, startPos - 1)
            lastPart = Mid(myStr, endPos + 1, Len(myStr) - endPos)
            myStr = firstPart + lastPart


            'now get the position of the next <
            startPos = InStr(1, myStr, "<", CompareMethod.Text)

        Loop
        StripHTML = Trim(myStr)
        'squeeze multiple spaces down to only one space
        StripHTML = Replace(StripHTML, "  ", " ", , , CompareMethod.Text)
        StripHTML = Replace(StripHTML, "&nbsp;", "", , , CompareMethod.Text)

        Return StripHTML
errHandler:
        Call CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err().Description,
                                   MsgBoxResult.Ok,
                                   NameOf(SendIndividually) & "." & NameOf(StripHTML))
        Return htmlText
    End Function

    Public Function XMLEncode(ByVal expression As String) As String
        XMLEncode = expression
        XMLEncode = Replace(XMLEncode, "&", "&amp;")
        XMLEncode = Replace(XMLEncode, "<", "&lt;")
        XMLEncode = Replace(XMLEncode, ">", "&gt;")
    End Function

    Private Sub WriteToLog(ByRef functionName As String, ByRef msg As String)
        Dim log As New CLog
        log.SaveMessage(m_section, functionName, msg, False)
        log = Nothing
    End Sub

End Module
End Namespace
