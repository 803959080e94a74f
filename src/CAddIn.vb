''' <summary>
''' The class that the engine creates when it loads the add-in. It keeps the engine for the rest of the
''' add-in and passes the engine's internal commands on to the one sending window.
''' </summary>
Public Class CAddIn

    Private m_backgroundProgress As frmBackgroundProgress

    Public Sub New(ByVal engine As ElnetoInterfaceEngine.IEngineAPI)
        SendIndividuallyShared.m_engine = engine
        ' The commands save the state under this title before any campaign has loaded.
        ThreadWork.m_appTitle = ElnetoShared.YSUtil_GetAppTitle()
    End Sub

    ''' <summary>
    ''' m_cmdInternalShow, m_cmdInternalPause, m_cmdInternalResume or m_cmdInternalHalt. The window is made
    ''' anew when there is none or the last one was closed.
    ''' </summary>
    Public Function Command(ByVal internalCommand As Integer) As Boolean
        If m_backgroundProgress Is Nothing OrElse m_backgroundProgress.IsDisposed Then
            m_backgroundProgress = New frmBackgroundProgress
        End If
        Return m_backgroundProgress.Command(internalCommand)
    End Function

End Class
