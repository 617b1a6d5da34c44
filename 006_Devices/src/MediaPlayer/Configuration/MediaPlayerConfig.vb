' Builds a shared look-up table from the decoder configuration section that maps lower-cased file
' extensions to a media player type, then answers look-ups by extension. The first instance fills
' the table, and later instances reuse it.
Imports System.Configuration
Imports Devices.MediaPlayer.Configuration
Imports Devices.MediaPlayer.Configuration.MediaPlayerConfig

Namespace MediaPlayer.Configuration

Public Class MediaPlayerConfig
    'this class is used to create a look-up table that specifies which media player a file extension maps to.
    Private Shared MPConfigTable As Hashtable

    Public Sub New()
        If MPConfigTable Is Nothing Then
            'this configuration allows each music format to have its own media player selection
            MPConfigTable = New Hashtable
            ' If the section is missing, the table stays empty and every look-up returns
            ' NoPlayerDefined.
            Dim cSection As DecoderSection = CType(ConfigurationManager.GetSection("LanraLorDecoders"), DecoderSection)
            If Not cSection Is Nothing Then
                For Each dec As Decoder In cSection.Decoders
                    Try
                        Dim mp As MediaPlayerTypeEnum
                        ' Player names are compared case-insensitively; any name other than
                        ' wmplayer or qtplayer, for example "BassPlayer" or a misspelling, selects
                        ' the Bass player.
                        Select Case dec.MediaPlayer.ToLower()
                            Case "wmplayer"
                                mp = MediaPlayerTypeEnum.WMPlayer
                            Case "qtplayer"
                                mp = MediaPlayerTypeEnum.QuickTimePlayer
                            Case Else
                                'default to Bass player
                                mp = MediaPlayerTypeEnum.BassPlayer
                        End Select

                        Dim extension As String = dec.Extension.ToLower
                        ' When two decoders share an extension, the later one wins: "MP3" with
                        ' QTPlayer followed by "mp3" with WMPlayer leaves "mp3" mapped to
                        ' WMPlayer.
                        If MPConfigTable.ContainsKey(extension) Then
                            MPConfigTable.Remove(extension)
                        End If
                        MPConfigTable.Add(extension, mp)
                    Catch ex As Exception
                        ' A failing entry is logged as warning 202 and skipped, and the loop
                        ' continues with the next decoder.
                        ApplicationGlobals.Globals.glbAppTracer.TraceEvent(TraceEventType.Warning, 202, "Invalid Decoder specified in LanraLorSvc.exe.config file")
                    End Try
                Next
            End If
        End If
    End Sub

    Public Function GetMediaPlayerType(ByVal extension As String) As MediaPlayerTypeEnum
        ' Lower-casing matches the keys stored by the constructor, so "WMA" finds the entry for
        ' "wma".
        Dim myExtension As String = extension.ToLower
        If Not MPConfigTable Is Nothing Then
            If MPConfigTable.ContainsKey(myExtension) Then
                Return CType(MPConfigTable.Item(myExtension), MediaPlayerTypeEnum)
            End If
        End If
        Return MediaPlayerTypeEnum.NoPlayerDefined
    End Function
End Class


End Namespace
