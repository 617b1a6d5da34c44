' Plain data holders with public fields and no behavior: MediaMetaData holds the tag values,
' duration and picture count of one media item, while MediaPict holds one image with its
' description and type text.
Imports System.Drawing

Namespace AudioRenderer
#Region "Media Meta Data Classes"
    Public Class MediaMetaData

        Public EncodedBy As MetaDataEncodedByEnum
        Public Album As String
        Public AlbumArtist As String
        Public Artist As String
        Public Comment As String
        Public composer As String
        Public Duration As Single
        Public Genre As String
        Public Publisher As String
        Public Title As String
        Public Track As String
        Public Year As String
        Public PictureCount As Integer
    End Class
    Public Class MediaPict
        Public Description As String
        Public Picture As Image
        Public Type As String
    End Class
#End Region
End Namespace
