' Builds a list of local AM and FM radio stations from the RadioTime OPML web service. The shared
' Zip, City and Country properties choose the query: a zip search first, then a city search with
' an optional country, and otherwise a browse of local stations. The function loads the station
' listing and a genre table, then fetches a genre detail document for each listed entry and merges
' their station elements into one container. It projects that container into RadioStation objects
' sorted by frequency, using LookupGenre and GetLargestStationLogo for the category and logo
' fields. Any exception is logged and the function returns Nothing.
Imports System.Xml.Linq
Imports RadioLibrary.Radio

Namespace MusicServices
    Public Class RadioTime
        Public Shared Property Zip() As String = Nothing
        Public Shared Property City() As String = Nothing
        Public Shared Property Latitude() As String = Nothing
        Public Shared Property Longitude() As String = Nothing
        Public Shared Property Country() As String = Nothing
        Public Shared Property UserName() As String = Nothing
        Public Shared Property Password() As String = Nothing
        ''' <summary>
        ''' AppSettings yields Nothing for a missing key, so the If falls back to the built-in base
        ''' address.
        ''' </summary>
        Private Shared ReadOnly RTBaseURL As String = If(System.Configuration.ConfigurationManager.AppSettings("RadioTimeBaseURL"), "http://opml.radiotime.com/")
        Public Shared Function GetLocalStations() As List(Of RadioStation)
            Try
                Dim queryDetails As String = Nothing

                'Can query by zip code or by city and country, otherwise browse the local stations
                If Zip IsNot Nothing Then
                    ' Zip takes priority, so City and Country are ignored whenever Zip is set.
                    queryDetails = "query=" & Uri.EscapeDataString(Zip)
                ElseIf City IsNot Nothing Then
                    queryDetails = "city=" & Uri.EscapeDataString(City)
                    ' Country is only used alongside City, never with a zip query.
                    If Country IsNot Nothing Then
                        queryDetails &= "&country=" & Uri.EscapeDataString(Country)
                    End If
                End If

                Dim listingsDoc As XElement
                If queryDetails IsNot Nothing Then
                    listingsDoc = XElement.Load(RTBaseURL & "search.ashx?" & _
                                                queryDetails & _
                                                "&filter=off&types=station&partnerId=YOUR_PARTNER_ID")
                Else
                    listingsDoc = XElement.Load(RTBaseURL & "browse.ashx?c=local" & _
                                                "&filter=off&types=station&partnerId=YOUR_PARTNER_ID")
                End If

                Dim genresDoc As XElement = XElement.Load(RTBaseURL & "describe.ashx" & _
                                                            "?c=genres&partnerId=YOUR_PARTNER_ID")

                Dim genres As New SortedList
                ' SortedList.Add throws on a duplicate or missing guide_id, and that aborts the
                ' whole call so it returns Nothing.
                For Each genreElement As XElement In genresDoc.Descendants("outline")
                    genres.Add(genreElement.@guide_id, genreElement.@text)
                Next

                ' Takes every outline in the listing, not only station entries, and each one costs
                ' a separate request below.
                Dim genreList = From stn In listingsDoc.Descendants("outline")
                                Select New With {.id = stn.@guide_id}


                ' Acts as a single root so that all fetched station elements can be queried
                ' together.
                Dim bgGenres As New XElement("DetailStations")
                For Each g In genreList
                    ' One synchronous HTTP load per listed entry, so a listing of 40 entries makes
                    ' 40 requests before anything is returned.
                    Dim genre As IEnumerable(Of XElement) = XElement.Load(RTBaseURL & "Describe.ashx" &
                                                                          "?id=" & g.id &
                                                                          "&detail=genre&partnerId=YOUR_PARTNER_ID") _
                                                                          .Descendants("station")
                    If genre IsNot Nothing Then
                        bgGenres.Add(genre)
                    End If
                Next

                ' Only AM or FM bands are kept. A station with no band element throws, and the
                ' whole call returns Nothing. Setting is text, so the ordering compares its numeric value.
                Return (From ts In bgGenres.Descendants("station")
                        Where ts.<band>.Value.StartsWith("AM", StringComparison.CurrentCultureIgnoreCase) Or ts.<band>.Value.StartsWith("FM", StringComparison.CurrentCultureIgnoreCase)
                        Select New RadioStation With {
                            .Description = String.Format("{1} {0} ({2}) {3}", ts.<band>.Value, ts.<frequency>.Value, ts.<call_sign>.Value, ts.<slogan>.Value).Trim(" "c),
                            .RadioType = IIf(ts.<band>.Value.StartsWith("AM", StringComparison.CurrentCultureIgnoreCase), Remote.MediaItemTypeEnum.AM, Remote.MediaItemTypeEnum.FM),
                            .Local = True,
                            .Setting = ts.<frequency>.Value,
                            .Category = LookupGenre(genres, ts.<genre_id>.Value),
                            .LogoURL = GetLargestStationLogo(ts.<logo>.Value)
                        }).OrderBy(Function(stn) Val(stn.Setting)).ToList()
            Catch ex As Exception
                ' The error is only written to debug output, and control falls through to the
                ' Nothing return.
                Debug.WriteLine("Exception in GetLocalStations(): " & ex.Message)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the genre name for a known id. A null, empty or unknown id gives "Other", so
        ''' Category is never empty.
        ''' </summary>
        Public Shared Function LookupGenre(ByVal LookupTable As SortedList, ByVal GenreID As String) As String
            If Not String.IsNullOrEmpty(GenreID) AndAlso LookupTable.Contains(GenreID) Then
                Return CStr(LookupTable(GenreID))
            Else
                Return "Other"
            End If
        End Function

        ''' <summary>
        ''' Returns Nothing for an empty URL or one without a dot. For example, "logo123.png"
        ''' becomes "logo123q.png", while "logo.png" is returned unchanged because no digit comes
        ''' before the dot.
        ''' </summary>
        Public Shared Function GetLargestStationLogo(ByVal logoURL As String) As String
            If Not String.IsNullOrEmpty(logoURL) Then
                Dim extensionSeparator As Integer = logoURL.LastIndexOf(".")
                If extensionSeparator <> -1 Then
                    If Char.IsDigit(logoURL(extensionSeparator - 1)) Then
                        'insert the suffix for the largest logo size before the extension
                        Return logoURL.Insert(extensionSeparator, "q")
                    Else
                        Return logoURL
                    End If
                End If
            End If
            Return Nothing
        End Function

    End Class
End Namespace
