''' <summary>
''' Accumulates summary data for one album. The name, ID and key are fixed at construction. The
''' track count and total duration grow through repeated AddTrack calls, and artwork ID and release
''' text are set afterwards. Artists, Genres and Songs are returned as the class's own ArrayList
''' objects, so callers fill them directly; nothing in this class adds to them.
''' </summary>
Public Class AlbumInfo
    Private _Name, _ID, _ArtworkID As String, _key As String, _Tracks As Integer, _Duration As Double, _Released As String
    Private _Artists As New ArrayList, _Genres As New ArrayList, _Songs As New ArrayList

    Public Sub New(ByVal AlbumName As String, ByVal ID As String, ByVal Key As String)
        _Name = AlbumName
        _ID = ID
        _key = Key
    End Sub

    ''' <summary>
    ''' Each call counts one track and adds its duration, so a track passed twice is counted twice.
    ''' For example, AddTrack(200.5) then AddTrack(180) gives Tracks 2 and a stored total of 380.5.
    ''' </summary>
    Public Sub AddTrack(ByVal Duration As Double)
        _Tracks += 1
        _Duration += Duration
    End Sub

    Public Property ArtworkID() As String
        Get
            Return _ArtworkID
        End Get
        Set(ByVal value As String)
            _ArtworkID = value
        End Set
    End Property

    Public ReadOnly Property Key() As String
        Get
            Return _key
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return _Name
        End Get
    End Property

    Public ReadOnly Property ID() As String
        Get
            Return _ID
        End Get
    End Property

    Public ReadOnly Property Tracks() As Integer
        Get
            Return _Tracks
        End Get
    End Property

    Public ReadOnly Property Duration() As Integer
        Get
            Dim outval As Integer = 0
            Try
                ' CInt rounds half to even, so a total of 380.5 becomes 380. A total outside the
                ' Integer range raises an OverflowException, which is caught, and the property
                ' then returns 0.
                outval = CInt(_Duration)
            Catch ex As Exception
                Debug.WriteLine("Exception in AlbumInfo.AddTracks(): " & ex.Message)
            End Try
            Return outval
        End Get
    End Property

    Public ReadOnly Property Artists() As ArrayList
        Get
            Return _Artists
        End Get
    End Property

    Public ReadOnly Property Genres() As ArrayList
        Get
            Return _Genres
        End Get
    End Property

    Public ReadOnly Property Songs() As ArrayList
        Get
            Return _Songs
        End Get
    End Property

    Public Property Released() As String
        Get
            Return _Released
        End Get
        Set(ByVal value As String)
            _Released = value
        End Set
    End Property

End Class
