''' <summary>
''' The state of the Windows Media library: the player's media collection, its audio items, and
''' where to look for folder artwork (settings UseFolderJPG and CustomJPGFilename).
''' </summary>
Partial Public Class WMMediaLibrary
    Private useFolderJPG As Boolean
    Private CustomJPGFilename As String
    Private _Library As WMPLib.IWMPMediaCollection
    Private _PlayList As WMPLib.IWMPPlaylist
End Class
