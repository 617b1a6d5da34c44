' Holds radio stations in a BindingList, so bound controls are notified of additions, removals and
' edits, and adds lookup by station ID.
Imports System.ComponentModel

Namespace Radio
    Public Class RadioStationCollection
        Inherits System.ComponentModel.BindingList(Of RadioStation)

        Public Sub New()

            MyBase.new()
            MyBase.AllowNew = True
            MyBase.AllowRemove = True
            MyBase.AllowEdit = True
            MyBase.RaiseListChangedEvents = True

        End Sub


        ''' <summary>
        ''' Scans the list in order and returns the first station whose StationID compares equal, or
        ''' Nothing when none matches.
        ''' </summary>
        Public Function FindByID(ByVal uniqueID As String) As RadioStation
            For Each oStation As RadioStation In MyBase.Items
                If oStation.StationID.CompareTo(uniqueID) = 0 Then Return oStation
            Next

            Return Nothing
        End Function

    End Class

End Namespace
