Imports System.IO
Imports System.Xml
Imports System.Xml.Linq
Imports ApplicationGlobals.Globals
Imports Remote

''' <summary>
''' Contains the configuration information for each BCX, MacroName, Enabled, etc..
''' For Async and zone based macros, we have the corresponding BWeventType, ZoneID or SourceID
'''</summary>
Public Class BitwiseEventManager

    ''' <summary>
    ''' The folder sits under the all-users application data folder, so every account on the machine
    ''' reads and writes the same config file.
    ''' </summary>
    Private bwmPathName As String = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Bitwise Controls"
    Private bwmFileName As String = bwmPathName & "\BitwiseConfig.xml"

    Private ConfigFlushTimer As System.Timers.Timer

    Private _ConfigChanged As Boolean = False

    ''' <summary>
    ''' This list is Shared, so all instances use one event list, and a LoadConfig on any instance
    ''' clears what the others loaded.
    ''' </summary>
    Private Shared _bwList As New ArrayList

    Public Sub New()

        'Make sure BitwiseConfig Folder exists in AllUsersApplicationData\Bitwise Controls (BitwiseConfig.xml will live there)
        If Not Directory.Exists(bwmPathName) Then
            Directory.CreateDirectory(bwmPathName)
        End If

        'load up global list with XML config file for BitwiseEvents
        LoadConfig()

        'Create our config flush timer
        ConfigFlushTimer = New System.Timers.Timer(60000)
        ' The timer fires once per Start, so a burst of edits produces a single save a minute
        ' after the last one.
        ConfigFlushTimer.AutoReset = False
        AddHandler ConfigFlushTimer.Elapsed, AddressOf ConfigFlushTimerHandler

        'Add our own listener here to catch ZonePropertyChangedEvent's
        AddHandler AVMatrixSwitch.AVZone.NotifyZonePropertyChanged, AddressOf ZonePropertyChangedHandler

    End Sub

    ''' <summary>
    ''' This stops any pending flush and writes straight away only if an edit is still unsaved, so
    ''' changes from the last minute survive shutdown.
    ''' </summary>
    Public Sub Close()
        ConfigFlushTimer.Stop()
        If Me.ConfigChanged = True Then
            Me.SaveConfig()
        End If
    End Sub

    ''' <summary>
    ''' Handler when AVZone Power/Volume/Source changed
    ''' </summary>
    Private Sub ZonePropertyChangedHandler(ByVal z As AVMatrixSwitch.AVZone, ByVal e As BaseObjects.PropertyChangedEvent)

        ' -1 means "no variable to set", and ExecuteMacro skips SetUserVariable for it. Only
        ' Volume and Input Source replace it, so a real value of -1 would also skip the variable.
        Dim VolumeLevel As Integer = -1

        'Map an AVZone property change to a BWeventType
        Dim bwEventType As Bitwise.BitwiseEventTypeEnum = Bitwise.BitwiseEventTypeEnum.None

        'Map an AVZone property to a Bitwise Event Type
        Select Case (e.PropertyName)

            Case "Power"
                If CBool(e.NewValue) = True Then
                    bwEventType = Bitwise.BitwiseEventTypeEnum.ZoneOn
                Else
                    bwEventType = Bitwise.BitwiseEventTypeEnum.ZoneOff
                End If
            Case "Volume"
                bwEventType = Bitwise.BitwiseEventTypeEnum.VolumeChanged
                VolumeLevel = CInt(e.NewValue)

            Case "VolumeAdjusted"
                If CDbl(e.NewValue) > 0 Then
                    bwEventType = Bitwise.BitwiseEventTypeEnum.VolumeUp
                Else
                    bwEventType = Bitwise.BitwiseEventTypeEnum.VolumeDown
                End If

            Case "Input Source"
                bwEventType = Bitwise.BitwiseEventTypeEnum.SourceChanged
                ' The new source value goes into the same slot as a volume level, so a
                ' source-change macro receives the source in its user variable.
                VolumeLevel = CInt(e.NewValue)

            Case "Muted"
                If CBool(e.NewValue) Then
                    bwEventType = Bitwise.BitwiseEventTypeEnum.MuteOn
                Else
                    bwEventType = Bitwise.BitwiseEventTypeEnum.MuteOff
                End If

            Case Else

        End Select


        'If we've successfully mapped...
        If Not bwEventType = Bitwise.BitwiseEventTypeEnum.None Then

            'Compose list of Bitwise Events that are defined for incoming EventType indicated by the property change
            Dim bwelist As ArrayList = GetBitwiseEventsByTypeAndZoneID(bwEventType, z.ZoneID.Value)

            'If we have at least one BW event for our macro
            If Not bwelist Is Nothing AndAlso bwelist.Count > 0 Then

                ' Only the first matching entry runs. Any later entries for the same zone and
                ' event type are ignored, and list order follows load order and
                ' AddOrUpdateBitwiseEvent appends.
                Dim bw As Bitwise.BitwiseEvent = CType(bwelist(0), Bitwise.BitwiseEvent)
                ExecuteMacro(bw.BcxID, bw.MacroNum, bw.VarID, VolumeLevel)
                bw = Nothing

            End If

        End If

    End Sub

    Private Sub ExecuteMacro(ByVal BcxID As String, ByVal MacroID As Integer, ByVal VarID As Integer, ByVal Value As Integer)

        If Not glbBitwiseSvc Is Nothing Then
            With CType(glbBitwiseSvc, BitwiseService)

                'if we are effecting a variable on the bitwise (i.e. for special zone event macros)
                If Not Value = -1 Then
                    .SetUserVariable(BcxID, VarID, Value)
                End If

                'execute the macro
                .ExecuteMacro(BcxID, MacroID)

            End With
        End If

    End Sub

    ''' <summary>
    ''' System.Timers.Timer raises Elapsed on a thread-pool thread, not on the UI thread.
    ''' </summary>
    Private Sub ConfigFlushTimerHandler(ByVal sender As System.Timers.Timer, ByVal e As System.Timers.ElapsedEventArgs)
        Me.SaveConfig()
    End Sub

    ''' <summary>
    ''' When the ConfigChanged property is set to true 
    ''' </summary>
    ''' <remarks>
    ''' The config flush timer gets reset for a minute and saves out 
    ''' </remarks>
    Public Property ConfigChanged() As Boolean
        Get
            Return _ConfigChanged
        End Get
        Set(ByVal value As Boolean)
            ' Setting False also stops the timer, so SaveConfig cancels any pending flush before
            ' it writes.
            _ConfigChanged = value
            'Each time something in the config is added or removed, reset the timer
            ConfigFlushTimer.Stop()

            ' The timer restarts on every True, so each edit pushes the save back a full 60000 ms.
            If value = True Then
                ConfigFlushTimer.Start()
            End If
        End Set
    End Property

    Public Sub LoadConfig()
        Try
            ' Clearing first makes a reload replace the list. If the file is missing, the list
            ' stays empty.
            _bwList.Clear()
            'Load config for all the BW events
            If File.Exists(bwmFileName) Then
                Dim bwmDoc As XDocument = XDocument.Load(bwmFileName)
                For Each be As XElement In bwmDoc...<BitwiseEvent>
                    Try
                        Dim _bwEvent As New Bitwise.BitwiseEvent()
                        With _bwEvent
                            .Enabled = CBool(be.@Enabled)
                            .BcxID = be.@BCXID
                            ' Enum.Parse throws on an unknown name. The Catch below then skips this
                            ' entry alone, and the entries after it still load.
                            .ZoneEventType = [Enum].Parse(.ZoneEventType.GetType(), be.@ZoneEventType)

                            'These two really map to ZoneID OR SourceID - just do a context check on the EventType 
                            .ZoneOrSourceID = CInt(be.@ZoneID)
                            .MacroNum = CInt(be.@MacroID)

                            'User Variable for input
                            .VarID = CInt(be.@VarID)
                        End With

                        ' Entries without a BCXID are dropped and never reach UpdateZoneVolumeType.
                        If Not _bwEvent.BcxID Is Nothing AndAlso _bwEvent.BcxID.Length > 0 Then
                            SyncLock _bwList
                                _bwList.Add(_bwEvent)
                            End SyncLock

                            'Make sure to set the zone type accurately if we've got ZoneVolumeUp/Down events configured
                            UpdateZoneVolumeType(_bwEvent)
                        End If
                    Catch ex As Exception
                        Log("BitwiseEventManager Exception: Skipped an unreadable entry in the bitwise config file: " & ex.ToString)
                    End Try

                Next

            End If
        Catch ex As Exception
            Log("BitwiseEventManager Exception: Failed to parse bitwise config file: " & ex.ToString)
        End Try

    End Sub

    Private Sub UpdateZoneVolumeType(ByVal be As Bitwise.BitwiseEvent)
        'If this is a ZoneVolumeUp/Down event, set the zone's VolumeControlType to FixedPress
        If be.ZoneEventType = Bitwise.BitwiseEventTypeEnum.VolumeDown Or be.ZoneEventType = Bitwise.BitwiseEventTypeEnum.VolumeUp Then

            ' ZoneOrSourceID is used as a zone ID here because volume up/down entries are keyed by
            ' zone.
            Dim _zone As AVMatrixSwitch.AVZone = FindZoneByID(be.ZoneOrSourceID)
            If Not _zone Is Nothing Then
                _zone.VolumeControlType(BaseObjects.ChangedByEnum.Ignore) = VolumeControlTypeEnum.Relative
            End If
        End If
    End Sub

    Private Function FindZoneByID(ByVal ZoneID As Integer) As AVMatrixSwitch.AVZone
        If Not AVMatrixSwitch.CurrentMatrix.Matrix Is Nothing Then

            ' Zones are scanned by position 0 to NumberOfZones-1 and matched on ZoneID, so IDs
            ' need not equal positions.
            For i As Integer = 0 To AVMatrixSwitch.CurrentMatrix.Matrix.NumberOfZones.Value - 1
                If AVMatrixSwitch.CurrentMatrix.Matrix.Zones(i).ZoneID.Value = ZoneID Then
                    Return AVMatrixSwitch.CurrentMatrix.Matrix.Zones(i)
                End If
            Next
        End If
        Return Nothing
    End Function

    Public Sub SaveConfig()
        Try
            'Reset configChanged
            Me.ConfigChanged = False

            Dim bwmDoc As New XDocument()
            Dim bwlElement As New XElement("BitwiseEvents")
            bwmDoc.Add(bwlElement)

            For Each be As Bitwise.BitwiseEvent In _bwList

                Dim bwStateElement = New XElement("BitwiseEvent")
                With bwStateElement
                    .Add(New XAttribute("Enabled", be.Enabled))
                    .Add(New XAttribute("BCXID", be.BcxID))
                    ' The enum is written by name, which is the form Enum.Parse in LoadConfig
                    ' reads back.
                    .Add(New XAttribute("ZoneEventType", be.ZoneEventType))
                    .Add(New XAttribute("ZoneID", be.ZoneOrSourceID))
                    .Add(New XAttribute("MacroID", be.MacroNum))
                    .Add(New XAttribute("VarID", be.VarID))
                End With
                bwlElement.Add(bwStateElement)
            Next

            'Final save .......
            bwmDoc.Save(bwmFileName)

        Catch ex As Exception
            Log("BitwiseEventManager Exception: Failed to save bitwise config file: " & ex.ToString)
        End Try
    End Sub

    Public Function GetBitwiseEventsByTypeAndZoneID(ByVal EventType As Bitwise.BitwiseEventTypeEnum, ByVal ZoneID As Integer) As ArrayList
        'Get the Bitwise event list for a given ZoneID - EventType
        Dim tempBWList As New ArrayList
        For Each be As Bitwise.BitwiseEvent In _bwList
            If be.ZoneOrSourceID = ZoneID Then
                'EventType can be AllEventsForZone
                If EventType = Bitwise.BitwiseEventTypeEnum.All Or be.ZoneEventType = EventType Then
                    tempBWList.Add(be)
                End If
            End If
        Next

        Return tempBWList

    End Function

    Public Function GetBitwiseEventsByTypeAndSourceID(ByVal EventType As Bitwise.BitwiseEventTypeEnum, ByVal SourceID As Integer) As ArrayList
        'Get the Bitwise event list for a given SourceID - EventType
        Dim tempBWList As New ArrayList
        For Each be As Bitwise.BitwiseEvent In _bwList
            If be.ZoneOrSourceID = SourceID Then
                'EventType can be AllEventsForSource
                If EventType = Bitwise.BitwiseEventTypeEnum.All And (be.ZoneEventType = Bitwise.BitwiseEventTypeEnum.SourceChanged Or be.ZoneEventType = Bitwise.BitwiseEventTypeEnum.SourceActive) Or be.ZoneEventType = EventType Then
                    tempBWList.Add(be)
                End If
            End If
        Next

        Return tempBWList

    End Function


    Public Sub AddOrUpdateBitwiseEvent(ByVal be As Bitwise.BitwiseEvent)
        If Not be Is Nothing Then
            ' Removing first keeps at most one entry per zone/source ID, BCXID and event type. An
            ' update replaces that entry and moves it to the end of the list.
            Me.RemoveBitwiseEvent(be)
            SyncLock _bwList
                _bwList.Add(be)
            End SyncLock

            'UpdateZoneVolumeType
            Me.UpdateZoneVolumeType(be)

            Me.ConfigChanged = True
        End If

    End Sub

    Public Sub RemoveBitwiseEvent(ByVal be As Bitwise.BitwiseEvent)
        'See we can find this item - and remove it
        Dim tbe As Bitwise.BitwiseEvent = Nothing
        For Each be1 As Bitwise.BitwiseEvent In _bwList
            ' Enabled, MacroNum and VarID are not compared, so an entry with a different macro
            ' still counts as the same one.
            If be.ZoneOrSourceID = be1.ZoneOrSourceID And be.BcxID = be1.BcxID And be.ZoneEventType = be1.ZoneEventType Then
                tbe = be1
                Exit For
            End If
        Next
        ' When nothing matched, the list and ConfigChanged are left untouched.
        If Not tbe Is Nothing Then
            SyncLock _bwList
                _bwList.Remove(tbe)
            End SyncLock

            Me.ConfigChanged = True
        End If
    End Sub

End Class
