' Play-queue contract for a source, with every member taking its source ID. Paged reads take
' StartIndex and NumberItems, while single items are read, deleted or jumped to by ItemID.
Imports System.Collections

Public Interface iMusicQueue
  ''' <summary>
  ''' MQTotalItems gives the count these pages run through.
  ''' </summary>
  Function MQGetItems(ByVal SourceID As Int32, ByVal StartIndex As Int32, ByVal NumberItems As Int32) As ArrayList
  Function MQGetItem(ByVal SourceID As Int32, ByVal ItemID As Int32) As MediaItem
  Function MQGetItemAlbumCoverArtID(ByVal SourceID As Int32, ByVal ItemID As Int32) As String
  Function MQTotalItems(ByVal sourceID As Int32) As Int32
  Function MQPlayedItems(ByVal sourceID As Int32) As Int32
  Function MQTotalDuration(ByVal SourceID As Int32) As Int32
  Function MQTotalProgress(ByVal sourceID As Int32) As Int32
  Sub MQClearItems(ByVal sourceID As Int32)
  Sub MQDeleteItem(ByVal sourceID As Int32, ByVal ItemID As Int32)
  Sub MQMoveToItem(ByVal sourceID As Int32, ByVal ItemID As Int32)
  ''' <summary>
  ''' Adds from a library selection, the same selection type that iMediaLibrary.PlaySelections
  ''' takes.
  ''' </summary>
  Sub MQAddItems(ByVal sourceID As Int32, ByVal SelectionList As MediaLibrarySelection, ByVal AddToQueue As Boolean)
  Sub MQMoveToNextItem(ByVal sourceID As Int32)
  Sub MQMoveToPreviousItem(ByVal sourceID As Int32)
  Sub MQReShuffle(ByVal sourceID As Int32)

    Function MQGetCurrentItemID(ByVal sourceID As Int32) As Int32
End Interface
