''' <summary>
''' Holds one artist picture as its URL and its pixel width and height. MusicInfo's parser fills it
''' from the largest size of an image element, and MusicInfo filters it by orientation and minimum
''' size when URLs are requested. Owner is stored but never set by that parser.
''' </summary>
Public Class MusicPict
    Private _URL As String
    Private _Width As Integer
    Private _Height As Integer
    Private _Owner As String

    Public Property Height() As Integer
        Get
            Return _Height
        End Get
        Set(ByVal value As Integer)
            _Height = value
        End Set
    End Property

    Public Property Owner() As String
        Get
            Return _Owner
        End Get
        Set(ByVal value As String)
            _Owner = value
        End Set
    End Property

    Public Property URL() As String
        Get
            Return _URL
        End Get
        Set(ByVal value As String)
            _URL = value
        End Set
    End Property

    Public Property Width() As Integer
        Get
            Return _Width
        End Get
        Set(ByVal value As Integer)
            _Width = value
        End Set
    End Property


End Class
