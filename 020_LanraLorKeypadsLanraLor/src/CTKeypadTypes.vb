Imports Devices

''' <summary>
''' Arguments of the keypad interface's zone events.
''' </summary>
Public Class CTEventArgs
    Inherits EventArgs
End Class

Public Enum PlayPauseStopEnum
    Play
    Pause
    [Stop]
End Enum

''' <summary>
''' Playback state of a zone's source as last shown on a keypad; PreviousState lets the caller spot
''' a change of state.
''' </summary>
Public Class SourceProgressData
    Public State As Remote.NowPlayingStatusEnum
    Public PreviousState As Remote.NowPlayingStatusEnum
    Public CurrentPosition As Integer
    Public Duration As Integer
    Public Repeat As Integer
    Public Shuffle As Boolean
End Class

''' <summary>
''' Configuration of the USB keypad hubs saved with the matrix.
''' </summary>
Public Class ConfigureCTKeypads
    Private Hubs As New List(Of USBxKeypadHub)
    Private CTi As CTKeypadInterface

    ''' <summary>
    ''' Opens a hub on each USB keypad hub found on this machine, all through one zone interface.
    ''' </summary>
    Public Sub Open(ByVal svc As BelnoVio.SystemSvc)
        CTi = New CTKeypadInterface
        CTi.Open(svc)
        OpenHubs()
    End Sub

    ''' <summary>
    ''' A hub was plugged in or out: the hubs are opened again from the new list.
    ''' </summary>
    Public Sub Refresh()
        CloseHubs()
        OpenHubs()
    End Sub

    Private Sub OpenHubs()
        For Each info As USBxHubInfo In USBKeypadHub.GetLanraLorUSBxHubList()
            Dim hub As New USBxKeypadHub(CTi, info.SerialPort)
            hub.Open()
            Hubs.Add(hub)
        Next
    End Sub

    Private Sub CloseHubs()
        For Each hub As USBxKeypadHub In Hubs
            hub.Close()
        Next
        Hubs.Clear()
    End Sub

    Public Sub Close()
        CloseHubs()
    End Sub

    ''' <summary>
    ''' One more than the highest hub ID saved with the current matrix, and 1 when none is saved.
    ''' </summary>
    Public Shared Function GetNextAvailableHubID() As Integer
        Dim NextID As Integer = 1
        If AVMatrixSwitch.CurrentMatrix.Matrix IsNot Nothing Then
            For Each hub As LanraLorKeypadHub In AVMatrixSwitch.CurrentMatrix.Matrix.KeypadHubs
                If hub.HubID.Value >= NextID Then NextID = hub.HubID.Value + 1
            Next
        End If
        Return NextID
    End Function
End Class
