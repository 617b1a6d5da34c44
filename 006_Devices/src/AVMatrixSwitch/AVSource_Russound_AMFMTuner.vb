' Represents one AM/FM tuner source on a Russound switch that starts on FM and listens to the
' shared TunerDisplayEvent of Russound_CAV_6_6. Every instance receives every display event, so
' the handler ignores events whose Source differs from SourceID. Message type &H10 carries band
' and frequency, enriched from glbRadioDB when it is present. Message type &H20 carries title and
' channel text.
Imports Devices.BaseObjects
Imports Remote
Imports ApplicationGlobals.Globals

Namespace AVMatrixSwitch
Public Class AVSource_Russound_AMFMTuner
    Inherits AVSource_Russound_Tuner

    Public Sub New(ByVal Parent As BaseObject)
        MyBase.New(parent, "Russound AMFMTuner", "Russound AM/FM Tuner" & Instancecount)
        TunerTypesConfigured = Remote.MediaItemTypeEnum.AM Or Remote.MediaItemTypeEnum.FM
        TunerControls = Remote.TunerCapabilitiesEnum.SavePresets Or Remote.TunerCapabilitiesEnum.AlwaysLockInStereo _
                       Or Remote.TunerCapabilitiesEnum.SavePresets Or Remote.TunerCapabilitiesEnum.SignalStrengthAvailable
        StationBand.Value = MediaItemTypeEnum.FM
        AddHandler Russound_CAV_6_6.TunerDisplayEvent, AddressOf TunerDisplayEventHandler
    End Sub
    Public Overrides Sub Init()
        ' Init can be called repeatedly, and the Initialized flag makes later calls return before
        ' the base initialization runs again.
        If Initialized Then Exit Sub
        MyBase.Init()
    End Sub

    Public Sub TunerDisplayEventHandler(sender As Devices.AVMatrixSwitch.AVSource_Tuner, e As Devices.AVMatrixSwitch.TunerNotificationEvent)
        If e.Source <> SourceID.Value Then
            Exit Sub
        End If


        'This is most likely the band and frequency plus a bit of crap.
        If e.MessageType = &H10 Then
            Dim sb As New System.Text.StringBuilder
            Dim band As MediaItemTypeEnum = MediaItemTypeEnum.Unknown
            ' The band comes only from the message suffix. A message ending in neither "FM" nor
            ' "AM" leaves band Unknown, and the whole update below is skipped.
            If e.DisplayMessage.EndsWith("FM") Then
                band = MediaItemTypeEnum.FM
            Else
                If e.DisplayMessage.EndsWith("AM") Then
                    band = MediaItemTypeEnum.AM
                End If
            End If
            If band = MediaItemTypeEnum.AM Or band = MediaItemTypeEnum.FM Then
                StationBand.Value = band
                StationSetting.Value = ParseFrequency(e.DisplayMessage)
                'Do a query if the radio DB is installed and active.
                If Not glbRadioDB Is Nothing Then
                    Dim mi As RadioLibrary.Radio.RadioStation = glbRadioDB.GetStationBySetting(band, StationSetting.Value)

                    ' When no station matches, the raw display text is used, with a generic
                    ' category and no artwork.
                    If mi Is Nothing Then
                        StationDescription.Value = e.DisplayMessage
                        StationCategory.Value = "Other"
                        StationArtworkID.Value = ""
                    Else
                        StationDescription.Value = mi.Description
                        StationCategory.Value = mi.Category
                        StationArtworkID.Value = mi.LogoURL
                    End If
                Else
                    ' Without the radio database only the description changes, and category and
                    ' artwork keep their previous values.
                    StationDescription.Value = e.DisplayMessage
                End If
            End If

        ElseIf e.MessageType = &H20 Then
            ' Field 4 updates the title and field 8 the channel info. Other fields are ignored.
            Select Case e.DisplayField
                Case 4
                    StationTitle.Value = e.DisplayMessage
                Case 8
                    StationChannelInfo.Value = e.DisplayMessage
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Returns the leading run of digits and dots after trimming spaces. For example, "98.5 FM"
    ''' stops at the space at index 4 and gives "98.5", while an all-digit string is returned whole
    ''' because i ends at Length.
    ''' </summary>
    Private Function ParseFrequency(ByVal str As String) As String
        If Not str Is Nothing Then

            str = str.Trim(" ")
            Dim cdata() As Char = str.ToCharArray
            Dim dcount As Integer
            Dim i As Integer
            Dim hasdecimal As Boolean
            Dim iseven As Boolean
            For i = 0 To str.Length - 1
                If Char.IsDigit(cdata(i)) Then
                    dcount = dcount + 1
                    iseven = Val(cdata(i)) Mod 2 = 0
                Else
                    If cdata(i) = "." Then
                        hasdecimal = True
                    Else
                        Exit For
                    End If
                End If
            Next
            Return str.Substring(0, i)
        Else
            Return Nothing
        End If
    End Function

End Class
End Namespace
