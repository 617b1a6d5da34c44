#Region "Imports"

Imports Remote.MediaHelpers
Imports Remote.MediaItem
Imports ValroRio.DVD_INFO
Imports Remote.BaseDevice

#End Region

	' Disable missing XML Comment warning
#Disable Warning CS1591
