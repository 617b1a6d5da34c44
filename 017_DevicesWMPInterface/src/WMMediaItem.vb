' Presents one Windows Media Player media object (IWMPMedia3) through the MediaItemTrack
' properties the rest of the program reads. Each getter asks the wrapped object for a named
' attribute at the moment it is read. Most getters turn a missing value or an exception into an
' empty string, 0.0, Nothing or False. Every setter does nothing, so the wrapper is read-only.
' Multi-valued attributes are joined with "/" by GetMultiValueAttribute, and Artwork builds a key
' from the album ID or from the album and artist text, then maps it to a unique ID.
Imports WMPLib
Imports Remote
Imports ApplicationGlobals

Public Class WMMediaItem
    Inherits MediaItemTrack

    ''' <summary>
    ''' Every property reads from this object, so values reflect its state when read, not when the
    ''' wrapper was built.
    ''' </summary>
    Private _Item As WMPLib.IWMPMedia3

    Public Sub New(ByVal LibID As String, ByVal MediaObj As IWMPMedia3)
        MyBase.New(LibID)
        _Item = MediaObj
        ServiceType = "Windows Media"
    End Sub

    ''' <summary>
    ''' Tries the album artist first and then Author, joining multiple values and stripping
    ''' non-printable characters. With an empty album artist and Author values "A" and "B", the
    ''' result is "A/B". There is no Try here, so exceptions from the player object reach the
    ''' caller.
    ''' </summary>
    Public Overrides Property Artists() As String
        Get
            Dim results As String

            results = HelperFunctions.StripNonPrintable(GetMultiValueAttribute("WM/AlbumArtist"))
            If Not results Is Nothing AndAlso results.Length > 0 Then
                Return results
            End If

            results = HelperFunctions.StripNonPrintable(GetMultiValueAttribute("Author"))
            If Not results Is Nothing AndAlso results.Length > 0 Then
                Return results
            End If

            Return "Artist information not available"
        End Get
        Set(ByVal Value As String)
            Return
        End Set
    End Property

    Public Overrides Property Duration() As Double
        Get
            Try
                ' A Nothing result makes s.Length throw, and a non-numeric string makes CDbl
                ' throw; both are caught and return 0.0.
                Dim s As String = _Item.getItemInfo("Duration")
                If s.Length > 0 Then
                    Return CDbl(s)
                Else
                    Return 0.0
                End If
            Catch ex As Exception
                Return 0.0
            End Try
        End Get
        Set(ByVal Value As Double)
            Return
        End Set
    End Property

    Public Overrides Property Title() As String
        Get
            Try
                Dim s As String = _Item.getItemInfo("Title")
                ' Nothing is turned into "" so callers can call string methods on the result
                ' without checking.
                If s Is Nothing Then
                    s = ""
                End If
                Return s
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal Value As String)
            Return
        End Set
    End Property

    Public Overrides Property FileOrStreamURL() As String
        Get

            Try
                ' Returning "" instead of Nothing matters to DRMProtected, which calls ToLower on
                ' this value.
                Dim s As String = MediaLibraryBase.ConvertMappedDriveToUNCpath(_Item.getItemInfo("SourceURL"))
                If s Is Nothing Then
                    s = ""
                End If
                Return s
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal Value As String)
            Return
        End Set
    End Property

    Public Overrides Property Album() As String
        Get
            Try
                Dim s As String = _Item.getItemInfo("WM/AlbumTitle")
                If s Is Nothing Then
                    s = ""
                End If
                Return s
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal Value As String)
            Return
        End Set
    End Property

    Public Overrides Property Composers() As String
        Get
            Try
                Dim s As String = GetMultiValueAttribute("WM/Composer")
                If s Is Nothing Then
                    s = ""
                End If
                Return s
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal Value As String)
            Return
        End Set
    End Property

    Public Overrides Property Conductors() As String
        Get
            Try
                Dim s As String = GetMultiValueAttribute("WM/Conductor")
                If s Is Nothing Then
                    s = ""
                End If
                Return s
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal Value As String)
            Return
        End Set
    End Property

    Public Overrides Property Genres() As String
        Get
            Try
                Dim s As String = GetMultiValueAttribute("WM/Genre")
                If s Is Nothing Then
                    s = ""
                End If
                Return s
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal Value As String)
            Return
        End Set
    End Property

    Public Overrides Property Track() As String
        Get
            Try
                ' Unlike the other string getters, this returns the player's value unchanged,
                ' which may be Nothing.
                Return _Item.getItemInfo("WM/Tracknumber")
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal Value As String)
            Return
        End Set
    End Property

    Public Overrides Property Released() As String
        Get
            Try
                Dim s As String = _Item.getItemInfo("ReleaseDateYear")
                If s Is Nothing Then
                    s = ""
                End If
                Return s
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal Value As String)
            Return
        End Set
    End Property

    Public Overrides Property ID() As Object
        Get
            Try
                ' Returns the tracking value as the player gives it, typed as Object, or Nothing
                ' if the read throws.
                Return _Item.getItemInfo("TrackingID")
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
        Set(ByVal Value As Object)

        End Set
    End Property

    ''' <summary>
    ''' Gets the number of values for the attribute and joins them. "If attrIndex" converts the
    ''' Integer to Boolean, so a "/" goes before every value except the first: values a, b, c give
    ''' "a/b/c". A count of 0 leaves Name as Nothing, which most callers turn into "".
    ''' </summary>
    Public Function GetMultiValueAttribute(ByVal AttrName As String) As String
        Dim attrCnt As Integer
        Dim attrIndex As Integer
        Dim Name As String = Nothing


        attrCnt = _Item.getAttributeCountByType(AttrName, "")
        For attrIndex = 0 To attrCnt - 1
            If attrIndex Then
                Name = Name & "/"
            End If
            Name = Name & _Item.getItemInfoByType(AttrName, "", attrIndex)
        Next
        Return Name
    End Function


    Public Overrides Property DRMProtected() As Boolean
        Get
            ' this will only be true for wma files
            Try
                ' Is_Protected is parsed with CBool. An empty value, a non-.wma URL or any
                ' exception falls through to False.
                If FileOrStreamURL.ToLower.Contains(".wma") Then
                    Dim s As String = _Item.getItemInfo("Is_Protected")
                    If s.Length > 0 Then Return CBool(s)
                End If
            Catch ex As Exception

            End Try
            Return False
        End Get
        Set(ByVal Value As Boolean)
            Return
        End Set
    End Property

    Public Overrides Property Artwork() As String
        Get
            ' Uses AlbumID when it is non-empty, otherwise Album plus Artists. With no AlbumID,
            ' album "Blue" and artists "Kim", the key is "BlueKim" before '&' is replaced by '_'
            ' and the result is mapped. There is no Try here, so exceptions from the player object
            ' reach the caller.
            Dim tmpimage As String = _Item.getItemInfo("AlbumID")
            If tmpimage IsNot Nothing Then
                If tmpimage.Length = 0 Then
                    tmpimage = Album + Artists
                End If
            Else
                tmpimage = Album + Artists
            End If
            Return ApplicationGlobals.Globals.MapNameToUniqueID(tmpimage.Replace("&"c, "_"c))
        End Get
        Set(ByVal Value As String)
            Return
        End Set
    End Property

    Public Overrides Property GetItem() As Object
        Get
            ' Gives callers the raw IWMPMedia3 when they need player-specific access beyond these
            ' properties.
            Return _Item
        End Get
        Set(ByVal Value As Object)
            'this will never be used
        End Set
    End Property


    Public Overrides Property Type() As MediaItemTypeEnum
        Get
            ' Always WM, which matches the branch in NowPlaying.GetNowPlayingItem that
            ' builds this class.
            Return MediaItemTypeEnum.WM
        End Get
        Set(ByVal Value As MediaItemTypeEnum)
            'this will never be used
        End Set
    End Property
End Class
