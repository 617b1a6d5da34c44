' Models radio stations and their categories, and raises one shared change event whenever a
' station's visible state changes. RadioStation keeps its values in private fields. Its Category
' and Favorite setters read and write the shared RadioDataBase.StationCategories and
' RadioDataBase.FavoriteStations collections, so those must exist before either property is used.
' New categories are created by the Category setter or by RadioStationCategories.AddCategory, and
' each one gets a fresh Guid key. Setting checks its value against the station's RadioType, so
' RadioType should be assigned before Setting.
Namespace Radio
Public Class RadioStation


    Dim _StationID As String
    Dim _ImageID As Guid
    Dim _Setting As String
    Dim _Description As String
    Dim CategoryID As Guid
    Dim _RadioType As Remote.MediaItemTypeEnum
    Dim _Favorite As Boolean
    Dim _Hidden As Boolean
    Dim _Master As Boolean
    Dim _Deleted As Boolean
    ''' <summary>
    ''' Starts at -1 rather than 0, so a first assignment of 0 still counts as a change and raises
    ''' the event.
    ''' </summary>
    Dim _BitRate As Integer = -1
    Dim _Popularity As Integer = 10000
    Dim _Persist As Boolean = True
    Dim _Local As Boolean
    Dim _PresetID As Integer = 0
    Dim _PresetBankID As Integer = 0
    Dim _LogoURL As String


    ''' <summary>
    ''' Shared, so one handler receives changes from every station instance; the sender argument
    ''' tells it which station changed.
    ''' </summary>
    Public Shared Event NotifyRadioStationChangedEvent(ByVal sender As Object, ByVal e As EventArgs)

    Public Sub New()
        ' Gives a fresh Guid string as the ID, raises no event, and leaves RadioType at the enum's
        ' default value.
        _StationID = Guid.NewGuid.ToString
    End Sub

    Public Sub New(ByVal ID As String, ByVal RadioType As Remote.MediaItemTypeEnum)
        _StationID = ID
        ' The image ID comes from the radio type. Because the event is shared, every subscriber is
        ' notified as soon as a station is built with this constructor.
        _ImageID = DefaultRadioImages.GetImageIDByRadioType(RadioType)
        _RadioType = RadioType
        RaiseEvent NotifyRadioStationChangedEvent(Me, EventArgs.Empty)
    End Sub

    Public Property BitRate() As Integer
        Get
            Return _BitRate
        End Get
        Set(ByVal value As Integer)
            ' Setters that compare first raise the event only on a real change.
            ' ListenerPopularity, Local, Persist, PresetBankID and StationID never raise it.
            If _BitRate <> value Then
                _BitRate = value
                RaiseEvent NotifyRadioStationChangedEvent(Me, EventArgs.Empty)
            End If
        End Set
    End Property

    Public Property ListenerPopularity() As Integer
        Get
            Return _Popularity
        End Get
        Set(ByVal value As Integer)
            _Popularity = value
        End Set
    End Property

    Public Property Local() As Boolean
        Get
            Return _Local
        End Get
        Set(ByVal value As Boolean)
            _Local = value
        End Set
    End Property

    Public Property LogoURL() As String
        Get
            Return _LogoURL
        End Get
        Set(ByVal value As String)
            ' VB's string <> treats Nothing and "" as equal, so changing the URL between those two
            ' values raises no event.
            If value <> _LogoURL Then
                _LogoURL = value
                RaiseEvent NotifyRadioStationChangedEvent(Me, EventArgs.Empty)
            End If
        End Set
    End Property

    Public Property Persist() As Boolean
        Get
            Return _Persist
        End Get
        Set(ByVal value As Boolean)
            _Persist = value
        End Set
    End Property

    Public Property PresetBankID() As Integer
        Get
            Return _PresetBankID
        End Get
        Set(ByVal value As Integer)
            _PresetBankID = value
        End Set
    End Property

    Public Property PresetID() As Integer
        Get
            Return _PresetID
        End Get
        Set(ByVal value As Integer)

            If value <> PresetID Then
                _PresetID = value
                RaiseEvent NotifyRadioStationChangedEvent(Me, EventArgs.Empty)
            End If

        End Set
    End Property

    Public Property StationID() As String
        Get
            ' StationID must not be set to Nothing, because this getter calls ToString on the
            ' field.
            Return _StationID.ToString
        End Get
        Set(ByVal Value As String)
            _StationID = Value
        End Set
    End Property

    Public Property Hidden() As Boolean
        Get
            Return _Hidden
        End Get
        Set(ByVal Value As Boolean)
            If _Hidden <> Value Then
                _Hidden = Value
                RaiseEvent NotifyRadioStationChangedEvent(Me, EventArgs.Empty)
            End If
        End Set
    End Property

    Public Property Master() As Boolean
        Get
            Return _Master
        End Get
        Set(ByVal Value As Boolean)
            If _Master <> Value Then
                _Master = Value
                RaiseEvent NotifyRadioStationChangedEvent(Me, EventArgs.Empty)
            End If
        End Set
    End Property

    Public Property Deleted() As Boolean
        Get
            Return _Deleted
        End Get
        Set(ByVal Value As Boolean)
            If _Deleted <> Value Then
                _Deleted = Value
                RaiseEvent NotifyRadioStationChangedEvent(Me, EventArgs.Empty)
            End If
        End Set
    End Property

    Public Property RadioType() As Remote.MediaItemTypeEnum
        Get
            Return _RadioType
        End Get
        Set(ByVal Value As Remote.MediaItemTypeEnum)
            If _RadioType <> Value Then
                _RadioType = Value
                RaiseEvent NotifyRadioStationChangedEvent(Me, EventArgs.Empty)
            End If
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            ' String.Compare orders Nothing before "", so unlike LogoURL, a change from Nothing to
            ' "" counts as a change here.
            If String.Compare(_Description, Value) <> 0 Then
                _Description = Value
                RaiseEvent NotifyRadioStationChangedEvent(Me, EventArgs.Empty)
            End If
        End Set
    End Property

    Public Property Setting() As String
        Get
            Return _Setting
        End Get
        Set(ByVal Value As String)
            ' iNetRadio, DAB and AM accept digits only. FM also accepts dots, so "101.5" is stored
            ' for FM but ignored for AM. Sirius and XM accept any value, and other types drop it
            ' silently.
            Select Case _RadioType
                Case Remote.MediaItemTypeEnum.iNetRadio, Remote.MediaItemTypeEnum.DAB, Remote.MediaItemTypeEnum.AM
                    If isFrequency(Value, False) Then
                        _Setting = Value
                    End If
                Case Remote.MediaItemTypeEnum.FM
                    If isFrequency(Value, True) Then
                        _Setting = Value
                    End If
                Case Remote.MediaItemTypeEnum.Sirius, Remote.MediaItemTypeEnum.XM
                    _Setting = Value
            End Select
            ' Raised even when the value was rejected or unchanged.
            RaiseEvent NotifyRadioStationChangedEvent(Me, EventArgs.Empty)
        End Set
    End Property

    ''' <summary>
    ''' Returns True only when each character is a digit, or a dot when pointPresent is True. Both
    ''' an empty string and "1.0.1" pass. For example, "87.5" with pointPresent False fails at the
    ''' dot. A Nothing value throws at freq.Length.
    ''' </summary>
    Function isFrequency(ByVal freq As String, ByVal pointPresent As Boolean) As Boolean

        Dim i As Integer
        For i = 0 To freq.Length - 1
            If Not Char.IsDigit(freq(i)) Then
                If pointPresent AndAlso freq(i) <> "." Then
                    Return False
                ElseIf Not pointPresent Then
                    Return False
                End If
            End If
        Next
        Return True

    End Function

    Public Property Category() As String
        Get
            ' Returns Nothing whenever CategoryID is not a key in the shared dictionary.
            If RadioDataBase.StationCategories.ContainsKey(CategoryID) Then
                Return RadioDataBase.StationCategories.Item(CategoryID).Name
            Else : Return Nothing
            End If
        End Get
        Set(ByVal Value As String)
            Dim Found As Boolean
            ' The match ignores case, so "jazz" reuses an existing "Jazz" category's ID. Otherwise
            ' a new category is created and added. The event is raised either way, even if the
            ' category did not change.
            For Each cat As RadioCategory In RadioDataBase.StationCategories.Values
                If String.Compare(cat.Name, Value, True) = 0 Then
                    CategoryID = cat.ID
                    Found = True
                    Exit For
                End If
            Next

            If Not Found Then
                Dim newCat As New RadioCategory(Value)
                CategoryID = newCat.ID
                RadioDataBase.StationCategories.Add(newCat.ID, newCat)
            End If

            RaiseEvent NotifyRadioStationChangedEvent(Me, EventArgs.Empty)

        End Set
    End Property

    Public Property Favorite() As Boolean
        Get
            Return _Favorite
        End Get
        Set(ByVal Value As Boolean)
            ' Keeps _Favorite in step with whether _StationID is in the shared list, and the
            ' Contains checks prevent duplicate entries. The list holds the ID current at this
            ' moment, so StationID should be set before Favorite.
            If Value Then
                If RadioDataBase.FavoriteStations.Contains(_StationID) = False Then
                    RadioDataBase.FavoriteStations.Add(_StationID)
                End If
            Else
                If RadioDataBase.FavoriteStations.Contains(_StationID) Then
                    RadioDataBase.FavoriteStations.Remove(_StationID)
                End If
            End If
            _Favorite = Value
            RaiseEvent NotifyRadioStationChangedEvent(Me, EventArgs.Empty)
        End Set
    End Property

End Class

Public Class RadioStationCategories
    Inherits SortedList(Of Guid, RadioCategory)

    ''' <summary>
    ''' The list is ordered by Guid key, so the names are sorted here with ArrayList's default
    ''' comparer. Names that appear more than once are all kept.
    ''' </summary>
    Public Function GetCategoryNames() As ArrayList

        Dim catArray As New ArrayList
        For Each cat As RadioCategory In Me.Values
            catArray.Add(cat.Name)
        Next
        catArray.Sort()
        Return catArray

    End Function

    ''' <summary>
    ''' Shared, so it works on RadioDataBase.StationCategories, not on any instance it might be
    ''' called through. It uses the same case-insensitive duplicate check as the Category setter but
    ''' raises no event.
    ''' </summary>
    Public Shared Sub AddCategory(ByVal Category As String)

        Dim Found As Boolean
        For Each cat As RadioCategory In RadioDataBase.StationCategories.Values
            If String.Compare(cat.Name, Category, True) = 0 Then
                Found = True
                Exit For
            End If
        Next

        If Not Found Then
            Dim newCat As New RadioCategory(Category)
            RadioDataBase.StationCategories.Add(newCat.ID, newCat)
        End If

    End Sub

End Class

Public Class RadioCategory

    ''' <summary>
    ''' Fixed once a category is built; it serves as the category's key in the sorted list.
    ''' </summary>
    Dim catID As Guid
    Dim catName As String

    Public Sub New(ByVal CategoryName As String)
        catID = Guid.NewGuid
        catName = CategoryName
    End Sub

    ''' <summary>
    ''' Lets a caller supply an existing ID, so the category keeps the key it already had.
    ''' </summary>
    Public Sub New(ByVal ID As Guid, ByVal CategoryName As String)
        catID = ID
        catName = CategoryName
    End Sub

    Public ReadOnly Property ID() As Guid
        Get
            Return catID
        End Get
    End Property

    Public Property Name() As String
        Get
            Return catName
        End Get
        Set(ByVal value As String)
            ' Renaming leaves the Guid key unchanged, so stations that refer to this category show
            ' the new name.
            catName = value
        End Set
    End Property

End Class

End Namespace
