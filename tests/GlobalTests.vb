''' <summary>
''' Unit tests for the shared helpers. MyReplace fills bracketed Substitute tags from a recipient's
''' Field elements, falling back to quoted defaults or to another named field, and empties texts
''' marked Do not send. XMLEncode escapes markup, Execute reports a failed launch, and CAddressEntry
''' cleans names and addresses. Every MyReplace test builds its fields through Fields. The
''' do-not-send flag is read from the shared m_doNotSend after the call that sets it.
''' </summary>
Public Class GlobalTests

    ''' <summary>A recipient's fields as the data file holds them.</summary>
    Private Shared Function Fields(ByVal xml As String) As XmlNodeList
        Dim document As New XmlDocument
        ' Wrapping the fragment in one Recipient element makes the Field elements its children; an
        ' empty fragment gives an empty list, meaning a recipient with no fields at all.
        document.LoadXml("<Recipient address=""ann@example.com"">" & xml & "</Recipient>")
        Return document.DocumentElement.ChildNodes
    End Function

    <Fact>
    Public Sub MyReplace_PutsTheRecipientsValueInPlaceOfTheTag()
        Assert.Equal("Dear Ann,", MyReplace("Dear [Substitute: First Name, Default: ""Friend""],", Fields("<Field name=""First Name"">Ann</Field>"), True))
        Assert.False(m_doNotSend)
    End Sub

    <Fact>
    Public Sub MyReplace_TakesTheWordSubstituteOutsideBracketsForText()
        Dim ann As XmlNodeList = Fields("<Field name=""First Name"">Ann</Field>")
        ' Only a bracketed tag is replaced: the bare word and an unrelated bracket pair such as
        ' [note] stay as written.
        Assert.Equal("Substitute for Ann.", MyReplace("Substitute for [Substitute: First Name, Default: ""Friend""].", ann, True))
        Assert.Equal("Please [note] substitute: Ann.", MyReplace("Please [note] substitute: [Substitute: First Name, Default: ""Friend""].", ann, True))
    End Sub

    <Fact>
    Public Sub MyReplace_UsesTheDefaultWhenTheFieldIsMissingOrEmpty()
        Dim text As String = "[Substitute: First Name, Default: ""Friend""] of [Substitute: Company Name, Default: &#8220;your firm&#8221;] " &
            "and [Substitute: Title, Default: &quot;Sir&quot;][Substitute: Last Name, Default: """"]."
        ' Traced: First Name is empty, so Friend; Company Name and Title are absent, so their
        ' defaults; Last Name's empty default adds nothing before the full stop.
        Assert.Equal("Friend of your firm and Sir.", MyReplace(text, Fields("<Field name=""First Name""></Field>"), False))
        Assert.Equal("blank", MyReplace("[Substitute: Empty, Default: " & ChrW(8220) & "blank" & ChrW(8221) & "]", Fields("<Field name=""Empty""></Field>"), False))
        ' A second value: the field that the default names, or else that value.
        Dim chain As String = "[Substitute: First Name, Default: ""Company Name"", ""Friend""]"
        ' First Name is empty, so the first default is read as a field name; Company Name exists,
        ' and its &amp; comes out as a plain ampersand.
        Assert.Equal("Cy & Sons", MyReplace(chain, Fields("<Field name=""First Name""></Field><Field name=""Company Name"">Cy &amp; Sons</Field>"), True))
        ' With neither field present, the last quoted value is used as text.
        Assert.Equal("Friend", MyReplace(chain, Fields(""), True))
        Assert.Equal("Ann", MyReplace(chain, Fields("<Field name=""First Name"">Ann</Field><Field name=""Company Name"">Lee</Field>"), True))
    End Sub

    <Fact>
    Public Sub MyReplace_ReplacesEveryTagWhenTheFirstComesOutEmpty()
        ' The first tag comes out empty; the later tag must still be replaced, and no message box
        ' may open.
        Dim text As String = "[Substitute: Last Name, Default: """"]Dear [Substitute: First Name, Default: ""Friend""]"
        Using closer As New MessageBoxCloser
            Assert.Equal("Dear Ann", MyReplace(text, Fields("<Field name=""First Name"">Ann</Field>"), True))
            Assert.Empty(closer.Captions)
        End Using
    End Sub

    <Fact>
    Public Sub MyReplace_ReadsHtmlTagsAndCDataValues()
        Dim text As String = "<p>[Substitute: <b>Company</b> <i>Name</i>, Default: <span>""none""</span>]</p>"
        ' Markup inside the tag is ignored when reading the name and default, and a CDATA[...]
        ' value is unwrapped and decoded.
        Assert.Equal("<p>Smith & Co</p>", MyReplace(text, Fields("<Field name=""Company Name"">CDATA[Smith &amp; Co]</Field>"), False))
    End Sub

    <Fact>
    Public Sub MyReplace_DoNotSendDefaultEmptiesTheTextAndFlagsIt()
        ' The whole text is emptied, not only the tag; the second call shows that an absent field
        ' acts like an empty one.
        Assert.Equal("", MyReplace("Hi [Substitute: First Name, Default: ""Do not send""]", Fields("<Field name=""First Name""></Field>"), True))
        Assert.True(m_doNotSend)
        Assert.Equal("", MyReplace("Hi [Substitute: Title, Default: ""Do not send""]", Fields(""), True))
        Assert.True(m_doNotSend)
    End Sub

    <Fact>
    Public Sub MyReplace_AttachesAFieldThatNamesAFile()
        Dim folder As String = Directory.CreateDirectory(Path.Combine(TestEnv.AppData, "attach-" & Guid.NewGuid().ToString("N"))).FullName
        Dim attachment As String = Path.Combine(folder, "price list.txt")
        File.WriteAllText(attachment, "prices")
        File.WriteAllText(Path.Combine(folder, "t.oft"), "Subject: s" & vbLf & "BodyFormat: Plain" & vbLf & vbLf & "body")
        Dim mail As Outlook.MailItem = New Outlook.Application(New Outlook.Profile("Outlook", folder)).CreateItemFromTemplate(Path.Combine(folder, "t.oft"))
        Dim fieldXml As String = "<Field name=""Price List"">" & attachment & "</Field>"

        ' Given a mail item, a field naming an existing file is attached to it and its tag becomes
        ' nothing.
        Assert.Equal("See .", MyReplace("See [Substitute: Price List, Default: ""the web""].", Fields(fieldXml), True, mail))
        mail.Send()
        ' Six bytes is the length of the text written to the file above.
        Assert.Contains("Attachments: price list.txt (6 bytes)", File.ReadAllText(Directory.GetFiles(Path.Combine(folder, "Outbox")).Single()))
        ' Without a mail item, the same path is inserted as text.
        Assert.Equal("See " & attachment & ".", MyReplace("See [Substitute: Price List, Default: ""the web""].", Fields(fieldXml), True))
    End Sub

    <Fact>
    Public Sub XMLEncode_EscapesAmpersandAndAngleBrackets()
        ' Every ampersand is escaped, even one that starts an entity, so encoding twice differs
        ' from encoding once.
        Assert.Equal("a &amp;lt; &amp; &lt;b&gt;", XMLEncode("a &lt; & <b>"))
    End Sub

    <Fact>
    Public Sub Execute_ReportsTheFailureWithoutShell32()
        Using closer As New MessageBoxCloser
            Assert.False(Execute("/tmp/readme.txt"))
            Assert.Single(closer.Captions)
        End Using
        Assert.Contains("Error occurred processing: /tmp/readme.txt", TestEnv.LogText())
    End Sub

    <Fact>
    Public Sub CAddressEntry_CleansTheDisplayName()
        ' Setting Name trims spaces, strips one layer of quotes and drops a trailing parenthesised
        ' address; Address is trimmed.
        Dim entry As New CAddressEntry With {.Name = "  ""Ann Lee (ann@example.com)""  ", .Address = " ann@example.com "}
        Assert.Equal("Ann Lee", entry.Name)
        Assert.Equal("ann@example.com", entry.Address)
        ' Column2 writes the name, and parentheses that do not hold the address stay.
        entry.Column2 = "'Bob (Sales)'"
        Assert.Equal("Bob (Sales)", entry.Name)
        entry.Name = "'""Cy""'"
        Assert.Equal("""Cy""", entry.Name)
        entry.Address = """cy@example.com"""
        Assert.Equal({"""Cy""", "cy@example.com"}, {entry.Name, entry.Address})
    End Sub

    <Fact>
    Public Sub CAddressEntry_BlanksANameEqualToItsAddressWhenWanted()
        Dim entry As New CAddressEntry With {.Name = "ann@example.com", .Address = "ann@example.com"}
        Assert.Equal("ann@example.com", entry.Name)
        entry.EmailAddressesAsBlankNamesWanted = 1
        ' With the option set, Column2 reads empty for a name equal to its address.
        Assert.Equal("", entry.Column2)
        entry.EmailAddressesAsBlankNamesWanted = 0
        Assert.Equal("", entry.Name)
    End Sub

End Class
