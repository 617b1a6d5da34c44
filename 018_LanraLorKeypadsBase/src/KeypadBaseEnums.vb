Option Explicit On
Option Strict On


Public Enum ScrollMessageEnum
    AutoScroll
    Start
    Scroll
    FinishedScroll
    Final

End Enum

''' <summary>
''' Ready is the zero value, so a new field of this type starts as Ready.
''' </summary>
Public Enum SongDisplayStateDef             'State for the display song on the music
    Ready                                   'Not set to display an album or a list
    DisplaySong                             'Display the song
    DisplayAlbum
    DisplayArtist
    EndDelay                                'Paused for displaying after ending an album or list

End Enum
