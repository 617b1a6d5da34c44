' Media library contract: GetMediaLibraryTypes lists the libraries, and a MediaLibrarySelection
' then drives the item count, the paged item fetch and PlaySelections for a source. Cover art is
' fetched by a single ID or by an AlbumArtCollection, and GetImage2 returns image bytes rendered
' to a requested size and style.
Imports System.Collections

Public Interface iMediaLibrary
  Function GetMediaLibraryTypes() As MediaLibraryType()
  ''' <summary>
  ''' StartIndex is passed ByRef, so the implementation can change the caller's value; NumItems
  ''' bounds the page and StartWithChar narrows it.
  ''' </summary>
  Function GetMediaLibraryItems(ByVal Selection As MediaLibrarySelection, ByRef StartIndex As Int32, ByVal NumItems As Int32, ByVal StartWithChar As String) As ArrayList
    Function GetMediaLibraryItemCount(ByVal Selection As MediaLibrarySelection) As Integer

    Function GetAlbumInfoForMediaLibraryItems(ByVal Items As ArrayList, ByVal MediaLibraryID As String, ByVal type As MediaItemTypeEnum) As ArrayList

  Function GetAlbumCoverArt(ByVal AlbumCoverArtID As String) As Byte()
  ''' <summary>
  ''' An overload of the call above that takes a collection instead of one ID.
  ''' </summary>
  Function GetAlbumCoverArt(ByVal AlbumCoverArtCollection As AlbumArtCollection) As Byte()
  Function GetImage2(ByVal ID As String, ByVal ImageTransformMode As Int32, ByVal Width As Int32, ByVal Height As Int32, _
                                  ByVal ReflectionPercent As Int32, ByVal BackgroundColor As Int32, _
                                  ByVal MinWidthBeforeScaling As Int32, ByVal MinHeightBeforeScaling As Int32) As Byte()
  Function PlaySelections(ByVal sourceID As Int32, ByVal Selection As MediaLibrarySelection, ByVal AddToQueue As Boolean) As Integer
  Sub RefreshMediaLibrary(ByVal MediaType As MediaItemTypeEnum)
  Sub RefreshMediaLibraryByID(ByVal MediaLibraryID As String)

    Function IsiPodDocked() As Boolean
End Interface
