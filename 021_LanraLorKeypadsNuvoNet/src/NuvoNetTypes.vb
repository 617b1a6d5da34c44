''' <summary>
''' What the adapter last showed on the control pads for one source: four display lines and the
''' album art fetched for the ALBUMARTFRAG requests.
''' </summary>
Public Class KeypadContent
    Public Lines(3) As String
    Public Artwork As Byte()
    Public ArtworkID As Integer
End Class

''' <summary>
''' Music server state sent in DISPINFOTWO: one state bit, with Shuffle and Repeat added as flags.
''' </summary>
<Flags()> Public Enum NuvoMusicServerStatusEnum
    Stopped = &H1
    Playing = &H2
    Paused = &H4
    Shuffle = &H8
    Repeat = &H10
End Enum

''' <summary>
''' Functions the music server offers the control pads, sent in DISPINFOTWO.
''' </summary>
<Flags()> Public Enum NuvoMusicServerSupportedEnum
    VolumeUpDown = &H1
    MuteToggle = &H2
    Shuffle_Repeat_Functions = &H4
    Skip_Forward_Back_Functions = &H8
End Enum

''' <summary>
''' Starts the NuVoNet adapter on a NUVO Grand Concerto matrix and stops it.
''' </summary>
Public Class NUVONetConfig
    Private Adapter As NUVO_NetAdapter

    Public Sub Open(ByVal Matrix As Devices.AVMatrixSwitch.AVMatrixSwitchBase)
        Close()
        If TypeOf Matrix Is Devices.AVMatrixSwitch.NUVO_Grand_Concerto Then
            Adapter = New NUVO_NetAdapter(DirectCast(Matrix, Devices.AVMatrixSwitch.NUVO_Grand_Concerto))
        End If
    End Sub

    Public Sub Close()
        If Adapter IsNot Nothing Then
            Adapter.Close()
            Adapter = Nothing
        End If
    End Sub
End Class
