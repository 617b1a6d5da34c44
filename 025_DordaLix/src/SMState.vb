''' <summary>
''' One step of SelectMusicControl's back history; kept in ViewState, hence Serializable.
''' </summary>
<Serializable()> Public Class SMState
    Public Album As String
    Public Artist As String
    Public Filter As String
    Public FirstRowIndex As Integer
    Public Genre As String
    Public Playlist As String
    Public SelectionType As Remote.MediaLibrarySelectionEnum
    Public MediaLibraryID As String
End Class
