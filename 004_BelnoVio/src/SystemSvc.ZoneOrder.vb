Imports Devices.AVMatrixSwitch

' The zone order half of SystemSvc: zones are listed in sections (one section for each location),
' a zone's LocationSortIndex holds its section and row (see SortIndex).
Partial Public Class SystemSvc

    Public Sub ResetZoneOrder() Implements ISystemSvc.ResetZoneOrder
        If (IsAppReadyAndLicenseValid()) Then
            'Back to the default order; GetAllZonesInfo sorts the zones again and renumbers their sort indices.
            CurrentMatrix.Matrix.ZonesCustomSorted.Value = False
            GetAllZonesInfo()
            NotifyConfigurationChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
        End If
    End Sub

    Public Sub MoveLocationForZone(ByVal ZoneID As Integer, ByVal Section As Integer, ByVal Row As Integer) Implements ISystemSvc.MoveLocationForZone
        If (IsAppReadyAndLicenseValid()) Then
            'Move one zone to the given row of the given section; it takes the location of that section.

            CurrentMatrix.Matrix.ZonesCustomSorted.Value = True

            Dim SortTree As List(Of List(Of ZoneInfo)) = CreateLocationSortIndexTree()
            Dim currentSortIndex As New SortIndex(CType(ZoneLocationSortIndex(ZoneID), Integer))

            If (currentSortIndex.Value <> -1) AndAlso (Section >= 0) Then
                Dim SectionList As List(Of ZoneInfo) = SortTree.Item(currentSortIndex.Section)
                Dim zi As ZoneInfo = SectionList.Find(Function(z) z.ZoneID = ZoneID)
                SectionList.Remove(zi)

                If (Section >= SortTree.Count) Then
                    'A section of its own at the end of the sort tree
                    SortTree.Add(New List(Of ZoneInfo))
                    Section = SortTree.Count - 1
                ElseIf (SortTree.Item(Section).Count > 0) Then
                    ZoneLocation(ZoneID) = SortTree.Item(Section).Item(0).Location
                End If

                If (Row < 0) OrElse (Row > SortTree.Item(Section).Count) Then
                    Row = SortTree.Item(Section).Count
                End If
                SortTree.Item(Section).Insert(Row, zi)

                RegenerateLocationSortIndices(SortTree)
            End If
            NotifyConfigurationChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
        End If
    End Sub

    Public Sub SplitLocationForZones(ByVal ZoneID As Integer, ByVal NewLocation As String) Implements ISystemSvc.SplitLocationForZones
        If (IsAppReadyAndLicenseValid()) Then
            'The zone and the zones below it in its section become a new section with the new location.

            If (Helper.StringNotNullEmptyOrBlank(NewLocation)) Then
                CurrentMatrix.Matrix.ZonesCustomSorted.Value = True

                Dim SortTree As List(Of List(Of ZoneInfo)) = CreateLocationSortIndexTree()
                Dim currentSortIndex As New SortIndex(CType(ZoneLocationSortIndex(ZoneID), Integer))

                If (currentSortIndex.Value <> -1) Then
                    Dim SectionList As List(Of ZoneInfo) = SortTree.Item(currentSortIndex.Section)
                    Dim RowIndex As Integer = SectionList.FindIndex(Function(z) z.ZoneID = ZoneID)
                    Dim NewSectionList As List(Of ZoneInfo) = SectionList.GetRange(RowIndex, SectionList.Count - RowIndex)
                    SectionList.RemoveRange(RowIndex, NewSectionList.Count)

                    For Each zi As ZoneInfo In NewSectionList
                        zi.Location = NewLocation
                        ZoneLocation(zi.ZoneID) = NewLocation
                    Next
                    SortTree.Insert(currentSortIndex.Section + 1, NewSectionList)

                    RegenerateLocationSortIndices(SortTree)
                End If
            End If
            NotifyConfigurationChanged(Remote.ConfigurationChangeEnum.ZoneSettings)
        End If
    End Sub

    Private Sub RegenerateLocationSortIndices(ByVal SortTree As List(Of List(Of ZoneInfo)))
        Dim SectionIndex As Integer = 0

        For Each SectionList As List(Of ZoneInfo) In SortTree
            'A section left empty by a move is dropped
            If (SectionList.Count > 0) Then
                For RowIndex As Integer = 0 To SectionList.Count - 1
                    Dim zi As ZoneInfo = SectionList.Item(RowIndex)
                    zi.LocationSortIndex = CInt(New SortIndex(SectionIndex, RowIndex).Value)
                    ZoneLocationSortIndex(zi.ZoneID) = zi.LocationSortIndex
                Next
                SectionIndex += 1
            End If
        Next
    End Sub

End Class
