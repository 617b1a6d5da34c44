' Stand-in for the commercial iPod library SharePodLib, with only the members the media library
' part calls. No iPod can be connected here: device listening raises no event and the list of
' connected iPods is empty. The types of a device, its tracks and playlists hold what they are given.
Imports System.Drawing

Namespace Global.SharePodLib

    Public NotInheritable Class SharePodLib
        Private Shared _LicensedTo As String
        Private Shared _LicenceKey As String

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Records the licence the program passes; it unlocks nothing in this stand-in.
        ''' </summary>
        Public Shared Sub SetLicence(ByVal licensedTo As String, ByVal licenceKey As String)
            _LicensedTo = licensedTo
            _LicenceKey = licenceKey
        End Sub
    End Class

    Public Enum FamilyEnum
        Unknown = 0
        iPhoneiPodTouch
        iPhoneiPodTouch3G
        iPhone3G
    End Enum

    Public Enum IPodLoadAction
        JustLoadBasics
    End Enum

    Public Delegate Sub IPodConnectedHandler(ByVal iPod As IPod)
    Public Delegate Sub IPodDisconnectedHandler(ByVal e As EventArgs)

    Public NotInheritable Class Device
        Private Shared _Listening As Boolean

        Private Sub New()
        End Sub

        Public Shared Event IPodConnected As IPodConnectedHandler
        Public Shared Event IPodDisconnected As IPodDisconnectedHandler

        ''' <summary>
        ''' Starts listening for iPods on the given window; none is ever attached here.
        ''' </summary>
        Public Shared Sub ListenForDeviceChanges(ByVal windowHandle As IntPtr)
            _Listening = True
        End Sub

        Public Shared Sub StopListeningForDeviceChanges()
            _Listening = False
        End Sub
    End Class

    Public Class DeviceInfo
        Public Property Family As FamilyEnum
        Public Property SerialNumber As String
    End Class

    Public Class FileSystem
        Public Property DriveLetter As String

        Public Sub CopyFileFromDevice(ByVal source As String, ByVal destination As String)
            IO.File.Copy(IO.Path.Combine(DriveLetter & ":\", source), destination, True)
        End Sub
    End Class

    Public Class TrackList
        Inherits List(Of Parsers.iTunesDB.Track)

        Public Function FindById(ByVal id As Integer) As Parsers.iTunesDB.Track
            Return Me.Find(Function(t) t.Id = id)
        End Function
    End Class

    Public Class PlaylistList
        Inherits List(Of Parsers.iTunesDB.Playlist)

        Public Function GetPlaylistByName(ByVal name As String) As Parsers.iTunesDB.Playlist
            Return Me.Find(Function(p) String.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    Public Class IPod
        Public ReadOnly Property DeviceInfo As New DeviceInfo
        Public ReadOnly Property FileSystem As New FileSystem
        Public ReadOnly Property Tracks As New TrackList
        Public ReadOnly Property Playlists As New PlaylistList

        ''' <summary>
        ''' No iPod is connected to this machine, so the list is always empty.
        ''' </summary>
        Public Shared Function GetAllConnectedIPods(ByVal loadAction As IPodLoadAction) As List(Of IPod)
            Return New List(Of IPod)
        End Function

        ''' <summary>
        ''' The body is empty in this stub, so calling Eject leaves the device as it is, whereas the
        ''' library's Eject ejects the iPod.
        ''' </summary>
        Public Sub Eject()
        End Sub
    End Class

    Public Class PhoneDevice
        Public Property SerialNumber As String
    End Class

    Public Class IPhoneDisconnectEventArgs
        Inherits EventArgs
        Public Property Device As New PhoneDevice
    End Class

    Public Class StandardIPodDisconnectEventArgs
        Inherits EventArgs
        Public Property DriveLetter As String
    End Class

End Namespace

Namespace Global.SharePodLib.Parsers.iTunesDB

    Public Class Artwork
        Public Property ImageSize As Long
        Public Property FilePath As String

        Public Function LoadFromFile() As Image
            Return Image.FromFile(FilePath)
        End Function
    End Class

    Public Class Track
        Public Property Id As Integer
        Public Property Title As String
        Public Property Album As String
        Public Property Artist As String
        Public Property Composer As String
        Public Property Genre As String
        Public Property Year As Integer
        Public Property TrackNumber As Integer
        Public Property FilePath As String
        Public Property Length As TimeSpan
        Public ReadOnly Property Artwork As New List(Of Artwork)
    End Class

    Public Class Playlist
        Private ReadOnly _Tracks As New List(Of Track)

        Public Property Name As String
        Public Property IsMaster As Boolean

        Public ReadOnly Property TrackCount As Integer
            Get
                Return _Tracks.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Track
            Get
                Return _Tracks(index)
            End Get
        End Property

        Public Sub AddTrack(ByVal track As Track)
            _Tracks.Add(track)
        End Sub

        Public Sub AddTrack(ByVal track As Track, ByVal index As Integer)
            _Tracks.Insert(index, track)
        End Sub

        Public Function ContainsTrack(ByVal track As Track) As Boolean
            Return _Tracks.Contains(track)
        End Function

        Public Sub RemoveTrack(ByVal track As Track)
            _Tracks.Remove(track)
        End Sub
    End Class

End Namespace
