''' <summary>
''' Plain container of values for the sending progress window: label texts, progress bar bounds and
''' position, a percentage and the enabled flags of the Cancel, Pause and Resume buttons. Each
''' property simply stores and returns its field, with no checks. So the progress value is not kept
''' between the minimum and maximum, and percentComplete is not derived from the bar values. Until
''' they are set, strings are Nothing, numbers 0 and flags False.
''' </summary>
Public Class CUIState

    Private m_lblCampaignValue As String
    Private m_lblProgressValue As String
    Private m_lblEmailingValue As String
    Private m_lblSendingFrom As String
    Private m_progressBarMin As Integer
    Private m_progressBarMax As Integer
    Private m_progressBarValue As Integer
    Private m_cmdCancelEnabled As Boolean
    Private m_cmdPauseEnabled As Boolean
    Private m_cmdResumeEnabled As Boolean
    Private m_percentComplete As Integer

    Public Property lblCampaignValue() As String
        Get
            lblCampaignValue = m_lblCampaignValue
        End Get
        Set(ByVal value As String)
            m_lblCampaignValue = value
        End Set
    End Property

    Public Property lblProgressValue() As String
        Get
            lblProgressValue = m_lblProgressValue
        End Get
        Set(ByVal value As String)
            m_lblProgressValue = value
        End Set
    End Property

    Public Property lblEmailingValue() As String
        Get
            lblEmailingValue = m_lblEmailingValue
        End Get
        Set(ByVal value As String)
            m_lblEmailingValue = value
        End Set
    End Property

    Public Property lblSendingFrom() As String
        Get
            lblSendingFrom = m_lblSendingFrom
        End Get
        Set(ByVal value As String)
            m_lblSendingFrom = value
        End Set
    End Property

    Public Property progressBarMin() As Integer
        Get
            progressBarMin = m_progressBarMin
        End Get
        Set(ByVal value As Integer)
            m_progressBarMin = value
        End Set
    End Property

    Public Property progressBarMax() As Integer
        Get
            progressBarMax = m_progressBarMax
        End Get
        Set(ByVal value As Integer)
            m_progressBarMax = value
        End Set
    End Property

    Public Property progressBarValue() As Integer
        Get
            progressBarValue = m_progressBarValue
        End Get
        Set(ByVal value As Integer)
            m_progressBarValue = value
        End Set
    End Property

    Public Property cmdCancelEnabled() As Boolean
        Get
            cmdCancelEnabled = m_cmdCancelEnabled
        End Get
        Set(ByVal value As Boolean)
            m_cmdCancelEnabled = value
        End Set
    End Property


    Public Property cmdPauseEnabled() As Boolean
        Get
            cmdPauseEnabled = m_cmdPauseEnabled
        End Get
        Set(ByVal value As Boolean)
            m_cmdPauseEnabled = value
        End Set
    End Property


    Public Property cmdResumeEnabled() As Boolean
        Get
            cmdResumeEnabled = m_cmdResumeEnabled
        End Get
        Set(ByVal value As Boolean)
            m_cmdResumeEnabled = value
        End Set
    End Property

    Public Property percentComplete() As Integer
        Get
            percentComplete = m_percentComplete
        End Get
        Set(ByVal value As Integer)
            m_percentComplete = value
        End Set
    End Property

End Class
