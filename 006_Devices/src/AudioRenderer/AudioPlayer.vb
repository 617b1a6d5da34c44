' Defines an abstract audio player that keeps a playback status and turns Play, Pause and Cancel
' requests into calls to the PlayResume, PlayPause and PlayStop hooks. Each status change is
' reported through NotifyPlayerEvent as a PlayerEvent. PlaySong marks the start of playback, and
' PlayCompleted or PlayError mark its end. WindowsPlayer adds a second abstract layer whose hooks
' are empty. A shared helper reads a version value from the local-machine registry and caches
' whether its major number is 11 or more.
Imports System.Security.Permissions
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports Devices.MediaLibrary
Imports Devices.Win32
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports System.Collections.Generic

#Region "Audio Player Class"
Namespace AudioRenderer

#Region "Player Event Class Argument"
    ''' <summary>
    ''' Event data for NotifyPlayerEvent. Source is the player's Name when the event is raised, and
    ''' Message is a status word such as PLAYING or an error text. Code is 0 except for errors
    ''' passed through PlayError.
    ''' </summary>
    Public Class PlayerEvent
        Inherits EventArgs
        Sub New(ByVal player As String, ByVal Msg As String, ByVal ErrorCode As Integer)
            Source = player
            Message = Msg
            Code = ErrorCode
        End Sub
        Public Source As String
        Public Message As String
        Public Code As Integer
    End Class
#End Region

#Region "Interface for audio renderer"
    Public MustInherit Class AudioPlayer
        Implements IDisposable

        'Class attributes
#Region "Class attributes"
        Private _Name As String
        Private _Duration As Integer
        Private _Location As String
        ''' <summary>
        ''' The status starts at NOT_INITIALIZED. In that state, and in COMPLETED or
        ''' ERROR_CONDITION, Play, Cancel and Pause do nothing, so only PlaySong moves the player
        ''' out of them.
        ''' </summary>
        Private _Status As PlayerStatus = PlayerStatus.NOT_INITIALIZED
        Friend _Volume As Integer
        Friend _Balance As Integer
#End Region
        ''' <summary>
        ''' Caches the registry version string. It stays Nothing while the value is absent, so the
        ''' lookup is repeated on each call until the value is found.
        ''' </summary>
        Private Shared _WMPVersion As String = Nothing
        Private Shared _WMP11pp As Boolean = False
        'Class Methods
#Region "Class Methods"
        Public Event NotifyPlayerEvent(ByVal sender As AudioPlayer, ByVal e As PlayerEvent)
        Sub New(ByVal Name As String)
            _Name = Name
        End Sub

        Public ReadOnly Property Duration() As Integer
            Get
                Return _Duration
            End Get
        End Property

        Public ReadOnly Property Location() As String
            Get
                Return _Location
            End Get
        End Property

        Public MustOverride Sub PlayResume()
        Public MustOverride Sub PlayStop()
        Public MustOverride Sub PlayPause()

        'Opens one audio file and attempts to play it within WDM Audio Renderer
        Public Overridable Sub PlaySong(ByVal AudioFile As String, ByVal Duration As Integer, ByVal EnableMetaDataSync As Boolean)
            ' Records the file and duration and sets PLAYING whatever the previous status was. It
            ' then traces and notifies. The base method starts no audio output itself.
            _Duration = Duration
            _Location = AudioFile
            _Status = PlayerStatus.PLAYING
            ApplicationGlobals.Globals.glbAppTracer.TraceInformation("Now playing " & AudioFile & " for " & Duration & " seconds")
            Notify("PLAYING")
        End Sub

        'Plays a queue which has already been established and played.
        Public Overloads Sub Play()
            ' Playback resumes only from STOPPED or PAUSED. The hook runs before the status
            ' changes, so if PlayResume throws, the status stays as it was and no event is raised.
            If _Status = PlayerStatus.STOPPED Or _Status = PlayerStatus.PAUSED Then
                PlayResume()
                _Status = PlayerStatus.PLAYING
                Notify("PLAYING")
            End If
        End Sub
        'Stops the song and resets the position to the beginning.
        Public Sub Cancel()

            ' Stopping is allowed only while PLAYING or PAUSED. It leaves the player STOPPED, and
            ' from there Play or Pause restarts playback through PlayResume.
            If _Status = PlayerStatus.PLAYING Or _Status = PlayerStatus.PAUSED Then
                PlayStop()
                _Status = PlayerStatus.STOPPED
                Notify("STOPPED")
            End If
        End Sub
        'Pauses a song is it is PLAYING, or plays a song is it is PAUSED
        Public Sub Pause()

            ' Works as a toggle: STOPPED or PAUSED resume to PLAYING, and PLAYING pauses. Any
            ' other status, such as COMPLETED, is ignored.
            If _Status = PlayerStatus.PAUSED Or _Status = PlayerStatus.STOPPED Then
                PlayResume()
                _Status = PlayerStatus.PLAYING
                Notify("PLAYING")
            ElseIf _Status = PlayerStatus.PLAYING Then
                PlayPause()
                _Status = PlayerStatus.PAUSED
                Notify("PAUSED")
            End If
        End Sub

        Public MustOverride Sub Close()

        Public MustOverride Function GetPosition() As Integer

        Public MustOverride Function SetPosition(ByVal NewPosition As Integer) As Integer

        Public Overridable Sub PlayCompleted()
            _Status = PlayerStatus.COMPLETED
            ApplicationGlobals.Globals.glbAppTracer.TraceInformation("Song completed")
            Notify("COMPLETED")
        End Sub

        Public Overridable Sub PlayError(ByVal ErrorCode As Integer, ByVal ErrorMessage As String)
            _Status = PlayerStatus.ERROR_CONDITION
            ApplicationGlobals.Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 201, "WMP Event Notification: Play Error")
            Notify(ErrorMessage, ErrorCode)
        End Sub

        Public Overridable Sub Notify(ByVal Message As String, Optional ByVal ErrorCode As Integer = 0)
            RaiseEvent NotifyPlayerEvent(Me, New PlayerEvent(_Name, Message, ErrorCode))
        End Sub

        ' Set/Return Current Position
        Public Property CurrentPosition() As Integer
            Get
                ' The backend is asked for the position only while PAUSED or PLAYING; in any other
                ' status the getter reports 0. The setter makes no such check and discards
                ' SetPosition's result.
                If _Status = PlayerStatus.PAUSED Or _Status = PlayerStatus.PLAYING Then
                    Return GetPosition()
                End If
                Return 0
            End Get
            Set(ByVal newPostion As Integer)
                SetPosition(newPostion)
            End Set
        End Property

        ' Set/Return Volume
        Public MustOverride Property Volume() As Integer

        ' Set/Return Balance
        Public MustOverride Property Balance() As Integer

        'Return current player status
        Public ReadOnly Property Status() As PlayerStatus
            Get
                Return _Status
            End Get
        End Property

        ' Set/Return current player name
        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal NewName As String)
                _Name = NewName
            End Set
        End Property
        'Dipose object
        Public Overridable Sub Dispose() Implements IDisposable.Dispose

        End Sub

        ''' <summary>
        ''' Splits the cached value on commas and tests the first part. For example, "12,0,0,1"
        ''' gives 12, which is at least 11, so the result is True. Any exception, such as a
        ''' non-numeric first part, is traced with id 202 and the function returns False. Because
        ''' the version string is already cached by then, later calls return False without reading
        ''' the registry again.
        ''' </summary>
        Shared Function isWMPver11orGreater() As Boolean
            Dim verArray() As String
            Try
                If _WMPVersion Is Nothing Then
                    _WMPVersion = GetRegistryKeyValue("HKEY_LOCAL_MACHINE\Software\Microsoft\Active Setup\Installed Components\{6BF52A52-394A-11d3-B153-00C04F79FAA6}", "Version")
                    If _WMPVersion IsNot Nothing Then
                        verArray = _WMPVersion.Split(",")
                        If CType(verArray(0), Integer) >= 11 Then
                            _WMP11pp = True
                        End If
                    End If
                End If
                Return _WMP11pp
            Catch ex As Exception
                ApplicationGlobals.Globals.glbAppTracer.TraceEvent(Diagnostics.TraceEventType.Error, 202, "Error in GetWMPVersion() : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Skips the first two path segments and always starts from LocalMachine\SOFTWARE. From
        ''' index 2 it opens each remaining segment in turn, closing the parent at each step. A
        ''' missing segment returns Nothing, and other failures are rethrown as a plain Exception
        ''' that keeps only the message.
        ''' </summary>
        Private Shared Function GetRegistryKeyValue(ByVal path As String, ByVal key As String) As Object
            Dim rk As Microsoft.Win32.RegistryKey = Nothing
            Dim splitPath() As String
            Try
                rk = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE", False)
                splitPath = path.Split("\")
                For i As Integer = 2 To splitPath.Length - 1
                    Dim subKey As Microsoft.Win32.RegistryKey = rk.OpenSubKey(splitPath(i), False)
                    rk.Close()
                    rk = subKey
                    If rk Is Nothing Then
                        Return Nothing
                    End If
                Next
                Return rk.GetValue(key)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            Finally
                If rk IsNot Nothing Then
                    rk.Close()
                End If
            End Try
        End Function

#End Region

    End Class
#End Region

#Region "Base class for Windows Based Players"
    ''' <summary>
    ''' Every playback hook here is empty, and GetPosition and SetPosition return the Integer
    ''' default 0. The base state machine therefore runs without producing sound. Subclasses must
    ''' still supply DriverName, Volume and Balance.
    ''' </summary>
    Public MustInherit Class WindowsPlayer
        Inherits AudioPlayer
        Sub New(ByVal Name As String)
            MyBase.New(Name)
        End Sub
        Public MustOverride Property DriverName() As String

        Public Overrides Sub Close()

        End Sub

        Public Overrides Function GetPosition() As Integer

        End Function

        Public Overrides Sub PlayPause()

        End Sub

        Public Overrides Sub PlayResume()

        End Sub

        Public Overrides Sub PlayStop()

        End Sub

        Public Overrides Function SetPosition(ByVal NewPosition As Integer) As Integer

        End Function

    End Class
#End Region

End Namespace
#End Region
