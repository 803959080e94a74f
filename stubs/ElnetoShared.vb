' Stand-in for the maker's shared library (ElnetoShared): the helpers and the log that every part of the
' add-in calls, written from their callers. Settings and files lie where the add-in's own code puts them.

Namespace ElnetoShared
    Public Module CYSUtil

        ''' <summary>Logs the message, then shows it.</summary>
        Public Function YSUtil_MsgBox(ByVal prompt As String, Optional ByVal buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal title As String = "") As MsgBoxResult
            Dim log As New CLog
            log.SaveMessage("MsgBox", title, prompt, True)
            Return MsgBox(prompt, buttons, title)
        End Function

        Public Sub YSUtil_DestroyComObject(ByVal comObject As Object)
            If comObject IsNot Nothing AndAlso Marshal.IsComObject(comObject) Then
                Marshal.ReleaseComObject(comObject)
            End If
        End Sub

        ''' <summary>The folder for logs and reports, created when missing; it ends with a separator.</summary>
        Public Function YSUtil_GetAppDataFolder(ByVal allUsers As Boolean) As String
            Dim folder As String = Path.Combine(Environment.GetFolderPath(If(allUsers, Environment.SpecialFolder.CommonApplicationData, Environment.SpecialFolder.ApplicationData)), "ElnetoSoftware")
            Directory.CreateDirectory(folder)
            Return folder & Path.DirectorySeparatorChar
        End Function

        Public Sub YSUtil_SetTheme(ByVal form As Form)
            form.BackColor = Color.FromArgb(234, 241, 250)
        End Sub

        ''' <summary>Reads the section's strings file (key=text lines) beside the program.</summary>
        Public Sub YSUtil_LoadLanguageStrings(ByRef strings As Dictionary(Of String, String), ByVal section As String)
            strings = New Dictionary(Of String, String)
            For Each line As String In File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, section & ".lang"))
                Dim pos As Integer = line.IndexOf("="c)
                If pos > 0 Then strings(line.Substring(0, pos).Trim()) = line.Substring(pos + 1)
            Next
        End Sub

        Public Function YSUtil_GetHelpForControl(ByVal strings As Dictionary(Of String, String), ByVal key As String) As String
            Return strings(key)
        End Function

        ''' <summary>The settings title of the current profile, as the add-in builds it.</summary>
        Public Function YSUtil_GetAppTitle() As String
            Dim current As String = GetSetting("ElnetoSoftware", "ElnetoSoftware", "CurrentProfile", "")
            If current = "" Then current = "ElnetoSoftware - " & Microsoft.Office.Interop.Outlook.Profile.Find("").Name
            Return current
        End Function

        Public Function OutlookTypeName(ByVal item As Object) As String
            Return TypeName(item)
        End Function

    End Module

    ''' <summary>Appends dated lines to ElnetoSoftware.log in the app data folder.</summary>
    Public Class CLog
        Public Sub SaveMessage(ByVal section As String, ByVal functionName As String, ByVal message As String, ByVal isError As Boolean)
            Dim line As String = Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & section & vbTab & functionName & vbTab & If(isError, "ERROR ", "") & message
            SyncLock GetType(CLog)
                File.AppendAllText(YSUtil_GetAppDataFolder(False) & "ElnetoSoftware.log", line & Environment.NewLine)
            End SyncLock
        End Sub
    End Class
End Namespace
