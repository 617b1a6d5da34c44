' Reads the audio device names from the BASS library on the first construction and shares that one
' list across all instances.
Imports Un4seen.Bass

Namespace WMPInterface
    Public Class AudioDevices
        Private Shared _AudioDeviceList As System.Collections.ArrayList
        Sub New()
            If _AudioDeviceList Is Nothing Then
                _AudioDeviceList = New ArrayList

                Dim odev As BASS_DEVICEINFO() = Bass.BASS_GetDeviceInfos()

                ' The loop starts at index 1, so device 0 is never listed. The list is never
                ' refreshed after it is first built.
                For i As Integer = 1 To Bass.BASS_GetDeviceCount() - 1
                    _AudioDeviceList.Add(Bass.BASS_GetDeviceInfos()(i).name)
                Next

            End If
        End Sub
        ''' <summary>
        ''' Returns the shared list itself, so a change made through one instance is seen by every
        ''' instance.
        ''' </summary>
        ReadOnly Property GetList() As System.Collections.ArrayList
            Get
                Return _AudioDeviceList
            End Get
        End Property
    End Class
End Namespace
