Namespace Global.LanraLor.AppStatusNotification

    ''' <summary>
    ''' The application's start-up state, read by the remote and WCF clients, and the task now
    ''' running (building a library, refreshing a service). Update raises AppStatusNotification for
    ''' every change.
    ''' </summary>
    Public Class NotifyAppStatus
        Public Shared Event AppStatusNotification(ByVal AppInitialized As Boolean, ByVal TaskCompleted As Boolean, ByVal TaskProgress As Integer, ByVal TaskName As String)

        Private Shared _AppInitialized As Boolean = False
        Private Shared _TaskCompleted As Boolean = True
        Private Shared _TaskProgress As Integer = 100
        Private Shared _TaskName As String = ""

        ''' <summary>
        ''' Set once the service has finished starting; clients wait for it.
        ''' </summary>
        Public Shared Property AppInitialized() As Boolean
            Get
                Return _AppInitialized
            End Get
            Set(ByVal value As Boolean)
                _AppInitialized = value
                RaiseEvent AppStatusNotification(_AppInitialized, _TaskCompleted, _TaskProgress, _TaskName)
            End Set
        End Property

        Public Shared ReadOnly Property TaskCompleted() As Boolean
            Get
                Return _TaskCompleted
            End Get
        End Property

        Public Shared ReadOnly Property TaskProgress() As Integer
            Get
                Return _TaskProgress
            End Get
        End Property

        Public Shared ReadOnly Property TaskName() As String
            Get
                Return _TaskName
            End Get
        End Property

        ''' <summary>
        ''' Reports the progress of a task in percent; 100 or more completes it.
        ''' </summary>
        Public Shared Sub Update(ByVal TaskName As String, ByVal PercentComplete As Integer)
            _TaskName = TaskName
            _TaskProgress = PercentComplete
            _TaskCompleted = (_TaskProgress >= 100)
            RaiseEvent AppStatusNotification(_AppInitialized, _TaskCompleted, _TaskProgress, _TaskName)
        End Sub
    End Class

End Namespace
