' Queues played and now-playing tracks and sends them to the Last.fm web service from a background
' thread. Construction reloads saved items from scrobble.xml in the all-users application data
' folder, then starts a worker. Every five seconds, once an authenticated session has been
' assigned through LastFMSession, the worker dequeues one item and posts it as
' track.updateNowPlaying or track.scrobble. UpdateNowPlaying and TrackScrobble add items, and a
' failed send puts the item back at the end of the queue. Close stops new items and the loop and
' writes the pending scrobbles back to the file.
Imports Lastfm.Services
Imports System.Collections.Generic
Imports System.Xml.XPath
Imports System.Xml
Imports System.IO

Public Class Scrobble

    ''' <summary>
    ''' The two-argument If returns the configured LastfmBaseURL setting, or the built-in address
    ''' when that key is absent.
    ''' </summary>
    Private Shared ReadOnly WSBase As String = If(System.Configuration.ConfigurationManager.AppSettings("LastfmBaseURL"), "http://ws.audioscrobbler.com/2.0/")

    ''' <summary>
    ''' First-in first-out list of pending items shared by the worker and the callers; code on both
    ''' sides locks this queue object before touching it.
    ''' </summary>
    Private _ScrobbleList As New Generic.Queue(Of ScrobbleItem)
    ''' <summary>
    ''' Set only by Close; it makes AddScrobbleItemToList drop new items and ends the worker loop at
    ''' its next check.
    ''' </summary>
    Private _IsClosing As Boolean = False

    Private _LastFMSession As Lastfm.Session = Nothing

    Public Sub New()
        'Load any queued up items...
        LoadScrobbleItems()
        Dim t As New System.Threading.Thread(AddressOf ScrobbleThread)
        t.Start()

    End Sub

    Public Sub Close()
        _IsClosing = True
        SaveScrobbleItems()

    End Sub

    ''' <summary>
    ''' Each pass sends at most one item, so a backlog drains at about one request per five seconds.
    ''' While no session is set, or the session is not authenticated, the loop only sleeps.
    ''' </summary>
    Private Sub ScrobbleThread()

        Dim si As ScrobbleItem
        Dim doc As XmlDocument

        Do
            If _LastFMSession IsNot Nothing Then
                If _LastFMSession.Authenticated Then
                    ' Reset so that an item sent in the previous pass is not enqueued again by the
                    ' Finally block.
                    si = Nothing

                    'Take the first item from the queue
                    SyncLock _ScrobbleList
                        If _ScrobbleList.Count > 0 Then
                            si = _ScrobbleList.Dequeue
                        End If
                    End SyncLock

                    If si IsNot Nothing Then

                        'We have an item, scrobble it
                        Try
                            Dim p As New RequestParameters
                            With si
                                If .Album IsNot Nothing Then p("album") = .Album
                                If .Artist IsNot Nothing Then p("artist") = .Artist
                                If .Title IsNot Nothing Then p("track") = .Title
                                ' Only scrobbles carry a play time; now-playing requests go out
                                ' without a timestamp.
                                If si.Type = ScrobbleItemTypeEnum.ScrobbleTrack Then p("timestamp") = Utilities.DateTimeToUTCTimestamp(.LastPlayed)
                            End With

                            Dim req As Services.Request
                            If si.Type = ScrobbleItemTypeEnum.NowPlaying Then
                                req = New Services.Request(WSBase, "track.updateNowPlaying", _LastFMSession, p)
                            Else
                                req = New Services.Request(WSBase, "track.scrobble", _LastFMSession, p)
                            End If

                            doc = req.execute()

                            Debug.WriteLine(String.Format("Scrobble: {0} - {1} ({2})", si.Title, si.Artist, si.Type))
                            ' Clearing si marks the send as successful, so Finally leaves it out
                            ' of the queue; any exception skips this line and the item is retried.
                            si = Nothing

                        Catch ex As Lastfm.Services.ServiceException
                            Debug.WriteLine("Scrobble Failed: " & ex.Type.ToString & _
                                            " description: " & ex.Description & _
                                            " exception: " & ex.ToString)
                        Catch ex As Exception
                            Debug.WriteLine("Scrobble Failed: " & ex.ToString)
                        Finally
                            ' An item that could not be sent goes back in the queue, so it is tried again
                            ' and saved on close.
                            If si IsNot Nothing Then
                                SyncLock _ScrobbleList
                                    _ScrobbleList.Enqueue(si)
                                End SyncLock
                            End If
                        End Try

                    End If

                End If
            End If

            ' The sleep also follows a successful send, and the closing flag is checked only after
            ' it, so the loop can run up to five seconds past Close.
            System.Threading.Thread.Sleep(5000)
        Loop Until _IsClosing

    End Sub

    ''' <summary>
    ''' Now-playing items are queued only while an authenticated session exists. TrackScrobble
    ''' queues plays regardless, so they wait until a session is set.
    ''' </summary>
    Public Sub UpdateNowPlaying(ByVal mItem As Devices.WMPInterface.MediaItemTrackOrStream)
        If _LastFMSession IsNot Nothing Then
            If _LastFMSession.Authenticated Then
                AddScrobbleItemToList(mItem, ScrobbleItemTypeEnum.NowPlaying)
            End If
        End If
    End Sub

    Public Sub TrackScrobble(ByVal mItem As Devices.WMPInterface.MediaItemTrackOrStream)
        AddScrobbleItemToList(mItem, ScrobbleItemTypeEnum.ScrobbleTrack)
    End Sub

    Private Sub AddScrobbleItemToList(ByVal mItem As Devices.WMPInterface.MediaItemTrackOrStream, ByVal Type As ScrobbleItemTypeEnum)
        ' After Close, new items are discarded rather than queued.
        If Not _IsClosing Then

            With mItem
                Dim si As ScrobbleItem

                ' Artist and title are both required; album may be Nothing. Whitespace-only text
                ' counts as present.
                If Not IsStringNothingOrEmpty(.Artists) And Not IsStringNothingOrEmpty(.Title) Then

                    si = New ScrobbleItem(Type, .Artists, .Album(), .Title, .LastPlayed)

                    SyncLock _ScrobbleList
                        _ScrobbleList.Enqueue(si)
                    End SyncLock

                End If
            End With

        End If
    End Sub

    ''' <summary>
    ''' Only ScrobbleTrack entries are written, and the type is not stored. Pending now-playing
    ''' items are lost, and everything read back later loads as a scrobble.
    ''' </summary>
    Private Sub SaveScrobbleItems()
        Try
            If _ScrobbleList IsNot Nothing Then

                Dim doc As New XDocument(New XDeclaration("1.0", "utf-8", "yes"))
                With doc
                    Dim rootnode As New XElement("ScrobbleList")
                    ' The query runs inside Add, so the worker and new plays are held off while
                    ' it reads the queue.
                    SyncLock _ScrobbleList
                        ' lastPlayed is written as the Date's string form, which LoadScrobbleItems
                        ' reads back with Date.Parse.
                        rootnode.Add(From si As ScrobbleItem In _ScrobbleList _
                                     Where si.Type = ScrobbleItemTypeEnum.ScrobbleTrack _
                                     Select <ScrobbleItem>
                                                    <track><%= si.Title %></track>
                                                    <artist><%= si.Artist %></artist>
                                                    <album><%= si.Album %></album>
                                                    <lastPlayed><%= si.LastPlayed %></lastPlayed>
                                                </ScrobbleItem>)
                    End SyncLock

                    .Add(rootnode)
                    ' Save replaces any earlier scrobble.xml with the current queue contents.
                    doc.Save(My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\scrobble.xml")
                End With

            End If
        Catch ex As Exception
            Debug.WriteLine("Exception in SaveScrobbleItems(): " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The method fills and returns the same queue field; the constructor ignores the returned
    ''' value. Child elements with other names are skipped.
    ''' </summary>
    Private Function LoadScrobbleItems() As Generic.Queue(Of ScrobbleItem)
        _ScrobbleList.Clear()

        Try
            Dim fileName As String = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\scrobble.xml"
            If System.IO.File.Exists(fileName) Then
                Dim doc As XDocument = XDocument.Load(fileName)


                For Each si As XElement In doc.Descendants("ScrobbleItem")
                    Dim newsi As New ScrobbleItem

                    For Each node As XElement In si.Elements
                        Select Case node.Name
                            Case "track"
                                newsi.Title = node.Value
                            Case "artist"
                                newsi.Artist = node.Value
                            Case "album"
                                newsi.Album = node.Value
                            Case "lastPlayed"
                                ' Unparsable text throws, which ends loading in the Catch. Items
                                ' enqueued before that point stay in the queue.
                                newsi.LastPlayed = Date.Parse(node.Value)
                        End Select
                    Next
                    _ScrobbleList.Enqueue(newsi)
                Next

            End If
        Catch ex As Exception
            Debug.WriteLine("Exception in LoadScrobbleItems(): " & ex.ToString)
        End Try

        Return _ScrobbleList
    End Function


    ''' <summary>
    ''' Returns True for Nothing or zero length, so Nothing and an empty string both count as empty.
    ''' </summary>
    Private Function IsStringNothingOrEmpty(ByVal str As String) As Boolean
        If str IsNot Nothing Then
            If str.Length > 0 Then
                Return False
            End If
        End If
        Return True
    End Function


    ''' <summary>
    ''' Assigning an authenticated session enables sending. Setting Nothing pauses the worker, while
    ''' TrackScrobble keeps queuing plays.
    ''' </summary>
    Public Property LastFMSession() As Lastfm.Session
        Get
            Return _LastFMSession
        End Get
        Set(ByVal value As Lastfm.Session)
            _LastFMSession = value
        End Set
    End Property

End Class
