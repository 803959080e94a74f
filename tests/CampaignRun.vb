''' <summary>
''' One campaign as the engine and the compose side leave it: a fresh "Outlook" profile, the data file and
''' template in a folder of their own, the queued settings, and the start class created with this engine.
''' </summary>
Friend Class CampaignRun
    Implements ElnetoInterfaceEngine.IEngineAPI, IDisposable

    Friend Const Title As String = "ElnetoSoftware - Outlook"
    Friend ReadOnly Folder As String = Path.Combine(TestEnv.AppData, "run-" & Guid.NewGuid().ToString("N"))
    Friend ReadOnly Profile As New Outlook.Profile("Outlook", Folder)
    Friend ReadOnly AddIn As CAddIn
    Public ReadOnly Property olApp As Outlook.Application Implements ElnetoInterfaceEngine.IEngineAPI.olApp

    ''' <summary>recipients: the Recipient elements; settings: name/value pairs saved under the title.</summary>
    Friend Sub New(ByVal template As String, ByVal recipients As String, ParamArray settings As String())
        Profile.CurrentUser = New Outlook.AddressEntry With {.Name = "Pat", .Address = "pat@example.com", .SMTPAddress = "pat@example.com"}
        Profile.Accounts.Add(New Outlook.Account("Other", "other@example.com"))
        Profile.Accounts.Add(New Outlook.Account("Sales", "sales@example.com"))
        olApp = New Outlook.Application(Profile)
        File.WriteAllText(Path.Combine(Folder, "Campaign.oft"), template)
        File.WriteAllText(Path.Combine(Folder, "Campaign.xml"), "<Campaign MessageClass=""IPM.Note"" InternetCodepage=""65001"">" &
            "<From>sales@example.com</From><BCC>boss@example.com</BCC><Recipients>" & recipients & "</Recipients></Campaign>")
        Try
            DeleteSetting(Title)
        Catch ex As ArgumentException
        End Try
        SaveSetting(Title, "ElnetoSoftware", "AppDataFolder", Folder & Path.DirectorySeparatorChar)
        SaveSetting(Title, "SendIndividually", "DataFilePath", Path.Combine(Folder, "Campaign.xml"))
        SaveSetting(Title, "SendIndividually", "RecipientIndex", "0")
        SaveSetting(Title, "SendIndividually", "SendState", "Sending")
        For i As Integer = 0 To settings.Length - 1 Step 2
            SaveSetting(Title, "SendIndividually", settings(i), settings(i + 1))
        Next
        File.Delete(TestEnv.LogPath)
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext)
        ThreadWork.m_state = Nothing
        AddIn = New CAddIn(Me)
    End Sub

    Friend Shared Function Recipient(ByVal address As String, ByVal firstName As String) As String
        Return "<Recipient address=""" & address & """><Field name=""First Name"">" & firstName & "</Field></Recipient>"
    End Function

    Friend ReadOnly Property State As String
        Get
            Return GetSetting(Title, "SendIndividually", "SendState", "")
        End Get
    End Property

    ''' <summary>The saved RecipientIndex.</summary>
    Friend ReadOnly Property Index As String
        Get
            Return GetSetting(Title, "SendIndividually", "RecipientIndex", "")
        End Get
    End Property

    ''' <summary>
    ''' Waits until the worker has begun its pause after the first send. Mono's settings (files under
    ''' ~/.mono/registry) are not safe for two threads at once: a value written or read while the other thread
    ''' opens the same key can be lost. So while a worker runs, the tests read settings and click only in these
    ''' pauses, or wait on what the window and the files show.
    ''' </summary>
    Friend Function WaitForPause() As Boolean
        Dim found As Boolean = WaitFor(Function() TestEnv.LogText().Contains("BackgroundSend.Timer" & vbTab & "Delaying"))
        Threading.Thread.Sleep(300)
        Return found
    End Function

    Friend ReadOnly Property Window As frmBackgroundProgress
        Get
            Return Application.OpenForms.OfType(Of frmBackgroundProgress)().FirstOrDefault()
        End Get
    End Property

    ''' <summary>The messages in a folder of the profile, oldest first.</summary>
    Friend Function Messages(ByVal folderName As String) As String()
        Dim files As String() = Directory.GetFiles(Profile.Folder(folderName).FolderPath)
        Array.Sort(files)
        Return Array.ConvertAll(files, Function(f) File.ReadAllText(f))
    End Function

    Friend Function Report() As String
        Return File.ReadAllText(Path.Combine(Folder, "Offer for [Substitute First Name, Default Friend].txt"))
    End Function

    ''' <summary>Pumps the window's messages until the condition holds; False after the given seconds.</summary>
    Friend Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 20) As Boolean
        Dim watch As Stopwatch = Stopwatch.StartNew()
        Do Until condition()
            If watch.Elapsed.TotalSeconds > seconds Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return True
    End Function

    ''' <summary>Closes what the run left open.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        WaitFor(Function() ThreadWork.m_backgroundProcessCopy Is Nothing OrElse Not ThreadWork.m_backgroundProcessCopy.IsBusy, 30)
        SaveSetting(Title, "SendIndividually", "SendState", "Cancelled")
        Window?.Close()
        ThreadWork.m_state = Nothing
    End Sub
End Class
