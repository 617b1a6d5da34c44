' Shared pieces for the media library code: placeholder texts for missing tag values, plain holder
' classes for search input, search results, query paging and per-view query state, and helpers for
' matching and cleaning strings. A comparer orders title-to-link pairs by title. The helpers and
' the comparer depend only on their arguments.
#Region "Imports"
Imports Remote
#End Region

#Region "MediaItem Specific"
Public Module Globals
    Public Const NoAlbumInfo As String = "Album information not available"
    Public Const NoArtistInfo As String = "Artist information not available"
    Public Const NoGenreInfo As String = "Other"
    Public Const NoComposerInfo As String = "Composer information not available"
    Public Const NoConductorInfo As String = "Conductor information not available"
    Public Const NoReleaseInfo As String = ""
    Public Const NoSongTitleInfo As String = "Song name not available"
End Module


Public Class SearchData
    Public TitleNames As [String]()
    Public AlbumNames As [String]()
    Public ArtistNames As [String]()
End Class

Public Class SearchResults
    Public TrackList As ArrayList
    Public ArtistList As ArrayList
    Public AlbumList As ArrayList
End Class

<Serializable()> _
Public Class QueryState
    Public FirstRow As Integer
    Public LastRow As Integer
    Public QryIndexFirstItem As Integer
    Public QryIndexLastItem As Integer
End Class

#End Region

#Region "Helper Functions"
Public Module HelperFunctions
    ''' <summary>
    ''' Case-insensitive prefix test. A Nothing search matches anything, while a Nothing str matches
    ''' only a Nothing search. For example, "The Beatles" with "the" gives True.
    ''' </summary>
    Public Function MatchString(ByVal str As String, ByVal search As String) As Boolean
        If (search Is Nothing) Then
            Return True
        End If
        If Not str Is Nothing Then
            Return str.ToLower.StartsWith(search.ToLower)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same rules as MatchString, but the search may appear anywhere. For example, "The Beatles"
    ''' with "beat" gives True.
    ''' </summary>
    Public Function ContainedInString(ByVal str As String, ByVal search As String) As Boolean
        If (search Is Nothing) Then
            Return True
        End If
        If Not str Is Nothing Then
            Return str.ToLower.Contains(search.ToLower)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Drops every character below the space character, such as tab, CR and LF, and keeps all
    ''' others, including non-ASCII ones. Nothing comes back as Nothing.
    ''' </summary>
    Public Function StripNonPrintable(ByVal inStr As String) As String
        If Not inStr Is Nothing Then
            Dim sbld As New System.Text.StringBuilder(inStr.Length)
            For i As Integer = 0 To inStr.Length - 1
                If inStr(i) >= " "c Then
                    sbld.Append(inStr(i))
                End If
            Next
            Return sbld.ToString
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Album "Abbey Road" with artist "X" gives "Abbey Road [X]".
    ''' </summary>
    Public Function CreateUniqueKey(ByVal album As String, ByVal artist As String) As String
        Return (album + " [" + artist + "]")
    End Function
End Module
#End Region

#Region "Media Library Item Support"

Friend Class MLItemQueryState
    Public View As MediaViews
    Public QryType As MLItemQueryStateEnum
    Public firstIndex As Integer
    Public searchFilter As String
    Public SongList As ArrayList
End Class

Public Structure SortedMediaItemLink
    Public Title As String
    Public Link As Integer
    Public Sub New(ByVal _Title As String, ByVal _Link As Integer)
        Title = _Title
        Link = _Link
    End Sub
End Structure
Friend Class SortMediaItemsComparer
    Implements IComparer
    ''' <summary>
    ''' Orders by Title, ignoring case, so "abba" and "ABBA" compare equal. Both arguments must be
    ''' boxed SortedMediaItemLink values.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        ' we know this is really a sorted media item
        ' box the object back into the type we know it is
        Dim itemA As SortedMediaItemLink = CType(x, SortedMediaItemLink)
        Dim itemB As SortedMediaItemLink = CType(y, SortedMediaItemLink)
        Return String.Compare(itemA.Title, itemB.Title, True)
    End Function
End Class
#End Region
