''' <summary>
''' Tells the caller which menu to show after a selection.
''' </summary>
Public Enum MenuActionEnum
    HideMenu
    DisplayLastMenu
    DisplayParentMenu
End Enum
