<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The tests' own home (test.runsettings gives the test host HOME and XDG_CONFIG_HOME), where the settings
''' and the app data folder lie, and helpers to read what the code under test left there.
''' </summary>
Friend Module TestEnv
    Friend ReadOnly Property AppData As String
        Get
            Return ElnetoShared.YSUtil_GetAppDataFolder(False)
        End Get
    End Property

    Friend ReadOnly Property LogPath As String
        Get
            Return AppData & "ElnetoSoftware.log"
        End Get
    End Property

    ''' <summary>
    ''' Read with write shared: Mono enforces file sharing, and the worker's log appends would fail (an error
    ''' box on the worker's thread) while a plain read holds the file.
    ''' </summary>
    Friend Function LogText() As String
        If Not File.Exists(LogPath) Then Return ""
        Using reader As New StreamReader(New FileStream(LogPath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Return reader.ReadToEnd()
        End Using
    End Function
End Module

''' <summary>While it lives, closes each message box that the code under test opens on this thread, and keeps their captions.</summary>
Friend Class MessageBoxCloser
    Implements IDisposable
    Private ReadOnly m_timer As New Timer With {.Interval = 100}
    Friend ReadOnly Captions As New List(Of String)

    Friend Sub New()
        AddHandler m_timer.Tick, AddressOf CloseMessageBoxes
        m_timer.Start()
    End Sub

    Private Sub CloseMessageBoxes(ByVal sender As Object, ByVal e As EventArgs)
        For Each form As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If form.GetType().Name = "MessageBoxForm" Then
                Captions.Add(form.Text)
                form.Close()
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_timer.Dispose()
    End Sub
End Class
