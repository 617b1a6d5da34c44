' Shared base for the Russound XM and Sirius tuners that turns display notifications from
' Russound_CAV_6_6 into station properties. Each instance subscribes in its constructor, ignores
' events from other sources, and stores the message in the property chosen by DisplayField. After
' every accepted event, BuildStationInfo recomposes StationChannelInfo from title, artist and
' category.
Imports Devices.BaseObjects

Namespace AVMatrixSwitch
Public MustInherit Class AVSource_Russound_XMorSIRIUSTuner
    Inherits AVSource_Russound_Tuner

    Public Sub New(ByVal Parent As BaseObject, ByVal Type As String, ByVal Name As String)
        MyBase.new(Parent, Type, Name)
        AddHandler Russound_CAV_6_6.TunerDisplayEvent, AddressOf TunerDisplayEventHandler
    End Sub
    Public Sub TunerDisplayEventHandler(sender As Devices.AVMatrixSwitch.AVSource_Tuner, e As Devices.AVMatrixSwitch.TunerNotificationEvent)

        If e.Source <> SourceID.Value Then
            Exit Sub
        End If

        Select Case e.DisplayField
            Case 2
                StationArtist.Value = e.DisplayMessage
            Case 7
                StationDescription.Value = e.DisplayMessage
                StationSetting.Value = ParseFrequency(e.DisplayMessage)
            ' Field 6 changes no property, though BuildStationInfo still runs afterwards.
            Case 6

            Case 4
                StationAlbum.Value = e.DisplayMessage
            Case 3
                StationCategory.Value = e.DisplayMessage
            Case 1
                StationTitle.Value = e.DisplayMessage
        End Select
        BuildStationInfo()
    End Sub

    ''' <summary>
    ''' Keeps only the leading digits, so a channel text such as "36 Hits" yields "36". Unlike the
    ''' AM/FM version, a dot also ends the run.
    ''' </summary>
    Private Function ParseFrequency(ByVal str As String) As String
        If Not str Is Nothing Then

            str = str.Trim(" ")
            Dim cdata() As Char = str.ToCharArray
            Dim dcount As Integer
            Dim i As Integer
            For i = 0 To str.Length - 1
                If Char.IsDigit(cdata(i)) Then
                    dcount = dcount + 1
                Else
                    Exit For
                End If
            Next
            Return str.Substring(0, i)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Joins the values that are not Nothing with " - ". For example, title "Hits", artist Nothing
    ''' and category "Pop" give "Hits - Pop".
    ''' </summary>
    Private Sub BuildStationInfo()

        Dim ci As String
        If Not StationTitle.Value Is Nothing Then
            ci = StationTitle.Value
        Else
            ci = ""
        End If
        If Not StationArtist.Value Is Nothing Then
            If ci.Length > 0 Then
                ci = ci + " - "
            End If
            ci += StationArtist.Value
        End If
        If Not Me.StationCategory.Value Is Nothing Then
            If ci.Length > 0 Then
                ci = ci + " - "
            End If
            ci += StationCategory.Value
        End If

        StationChannelInfo.Value = ci

    End Sub
End Class
End Namespace
