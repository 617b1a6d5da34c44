Imports System.IO
Imports Remote
Imports RadioLibrary.Radio
Imports Xunit

' The station database is shared (static) state, so all its tests sit in this one class.
Public Class RadioDataBaseTests
    ''' <summary>
    ''' Three FM stations, one of which has the category "rock" in lower case, and one AM station.
    ''' The tests below rely on these exact IDs, frequencies and categories.
    ''' </summary>
    Private Const StationsXml As String =
        "<RadioStations><FM>" &
        "<Station ID=""fm-1"" Description=""Rock 101"" Category=""Rock"" Setting=""101.1"" RadioType=""2"" />" &
        "<Station ID=""fm-2"" Description=""Jazz 88"" Category=""Jazz"" Setting=""88.5"" RadioType=""2"" />" &
        "<Station ID=""fm-3"" Description=""Classic Rock 95"" Category=""rock"" Setting=""95.3"" RadioType=""2"" />" &
        "</FM><AM><Station ID=""am-1"" Description=""News 1010"" Category=""News"" Setting=""1010"" RadioType=""1"" /></AM>" &
        "</RadioStations>"

    ''' <summary>
    ''' One folder per test instance, because xUnit builds a new instance for each test.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "radiodb-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly Db As RadioDataBase

    Public Sub New()
        Directory.CreateDirectory(Folder)
        ' StationEntries is shared across all instances, so it is emptied after the database is
        ' created. That way no test sees stations loaded by an earlier one.
        Db = New RadioDataBase
        RadioDataBase.StationEntries.Clear()
    End Sub

    Private Function Write(ByVal name As String, ByVal text As String) As String
        Dim file As String = Path.Combine(Folder, name)
        IO.File.WriteAllText(file, text)
        Return file
    End Function

    ''' <summary>
    ''' Turns an ArrayList of RadioStation into their IDs, in the order the database returned them.
    ''' </summary>
    Private Shared Function IDs(ByVal stations As ArrayList) As String()
        Return stations.Cast(Of RadioStation).Select(Function(s) s.StationID).ToArray()
    End Function

    <Fact>
    Public Sub LoadQueryMarkAFavouriteSaveAndLoadAgain()
        Assert.True(Db.Load(Write("RadioStations.xml", StationsXml), True))

        ' category names match whatever their case, and FM stations sort by their frequency
        Assert.Equal({"fm-3", "fm-1"}, IDs(Db.GetStationsByCategory(MediaItemTypeEnum.FM, "ROCK")))
        ' "Rock" and "rock" are listed as one category, so FM has two categories, sorted: Jazz,
        ' Rock.
        Assert.Equal({"Jazz", "Rock"}, Db.GetCategories(MediaItemTypeEnum.FM).Cast(Of String).ToArray())
        ' A category of Nothing returns every station of the type, which for AM is just am-1.
        Assert.Equal({"am-1"}, IDs(Db.GetStationsByCategory(MediaItemTypeEnum.AM, Nothing)))

        ' Looking up "FM-2" finds the station with ID fm-2, so IDs also match regardless of case.
        Db.GetStationByStationID(MediaItemTypeEnum.FM, "FM-2").Favorite = True
        Dim saved As String = Path.Combine(Folder, "saved.xml")
        ' Save is shared and writes every loaded station. It is also given a backup file path.
        Assert.True(RadioDataBase.Save(saved, Path.Combine(Folder, "backup.xml"), False))

        ' The entries are emptied before the reload, so the count of 4 can only come from the
        ' saved file.
        RadioDataBase.StationEntries.Clear()
        Assert.True(Db.Load(saved, True))
        Assert.Equal(4, RadioDataBase.StationEntries.Count)
        Assert.Equal({"fm-2"}, IDs(Db.GetStationFavorites(MediaItemTypeEnum.FM, False)))
        ' "88.50" finds the station whose setting is "88.5", so settings are matched by their
        ' value rather than their exact text.
        Assert.Equal("88.5", Db.GetStationBySetting(MediaItemTypeEnum.FM, "88.50").Setting)
    End Sub

    <Fact>
    Public Sub ImportACsvFileAndExportIt()
        ' Three lines, of which the third is not a station. Only two stations come out, so that
        ' line is skipped without failing the import.
        Dim csv As String = Write("sirius.csv", "184,Hits One,-,Pop" & vbLf & "20,Talk Twenty,-,Talk" & vbLf & "not a station line" & vbLf)
        Assert.True(Db.Import(csv, False))

        Dim pop As ArrayList = Db.GetStationsByCategory(MediaItemTypeEnum.Sirius, "Pop")
        Assert.Equal("Hits One", Assert.Single(pop.Cast(Of RadioStation)).Description)
        Assert.Equal(2, Db.GetStationsByCategory(MediaItemTypeEnum.Sirius, Nothing).Count)

        Dim exported As String = Path.Combine(Folder, "export.xml")
        Assert.True(Db.Export(exported, False))
        ' The export has a Sirius element holding the imported stations. They are sorted here so
        ' the check does not depend on export order.
        Dim stations = XElement.Load(exported).Element("Sirius").Elements("Station")
        Assert.Equal({"184", "20"}, stations.Select(Function(s) s.@Setting).OrderBy(Function(s) s).ToArray())
    End Sub

    <Fact>
    Public Sub AMasterFileUpdatesAStationButKeepsItsFavourite()
        Db.Load(Write("RadioStations.xml", StationsXml), True)
        Db.GetStationByStationID(MediaItemTypeEnum.FM, "fm-1").Favorite = True

        ' A second load with a station of the same ID replaces its description and setting. The
        ' favourite flag set at the line above survives.
        Db.Load(Write("master.xml", "<RadioStations><FM><Station ID=""fm-1"" Description=""Rock 102"" Category=""Rock"" Setting=""102.1"" RadioType=""2"" /></FM></RadioStations>"), True)

        Dim station As RadioStation = Db.GetStationByStationID(MediaItemTypeEnum.FM, "fm-1")
        Assert.Equal("Rock 102", station.Description)
        Assert.Equal("102.1", station.Setting)
        Assert.True(station.Favorite)
    End Sub

    <Fact>
    Public Sub APageOfOneCategoryFromATextAfterEveryCategoryGivesTheLast()
        Db.Load(Write("RadioStations.xml", StationsXml), True)
        Dim start As Integer = 0
        ' start is passed by reference. "Z" sorts after both FM categories, so a page of one item
        ' gives the last category, Rock, and start is moved to its index, 1.
        Assert.Equal({"Rock"}, Db.GetCategories(MediaItemTypeEnum.FM, start, 1, "Z").Cast(Of String).ToArray())
        Assert.Equal(1, start)
    End Sub

    <Fact>
    Public Sub NextAndPreviousStationWrapAround()
        Db.Load(Write("RadioStations.xml", StationsXml), True)
        ' By frequency the FM order is fm-2 (88.5), fm-3 (95.3), fm-1 (101.1). Next from the last
        ' station, fm-1, wraps to fm-2, and Previous from fm-2 wraps back to fm-1.
        Assert.Equal("fm-2", Db.GetNextPrevStation(MediaItemTypeEnum.FM, "fm-1", True).StationID)
        Assert.Equal("fm-1", Db.GetNextPrevStation(MediaItemTypeEnum.FM, "fm-2", False).StationID)
    End Sub

    <Fact>
    Public Sub ADabStationGetsTheDabImage()
        Dim images As String = Directory.CreateDirectory(Path.Combine(Folder, "img")).FullName
        ' Mono checks the file with the backslash mapped, but GDI+ opens the name as written
        Using b As New Drawing.Bitmap(3, 1)
            b.Save(Path.Combine(images, "DAB.png"), Drawing.Imaging.ImageFormat.Png)
            b.Save(images & "\DAB.png", Drawing.Imaging.ImageFormat.Png)
        End Using
        DefaultRadioImages.Path = images
        Using img As Drawing.Image = DefaultRadioImages.GetImageByRadioType(MediaItemTypeEnum.DAB)
            ' A width of 3 shows the DAB image was loaded from this folder and not from somewhere
            ' else.
            Assert.Equal(3, img.Width)
        End Using
    End Sub
End Class
