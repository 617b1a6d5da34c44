''' <summary>
''' Program-wide state any code can read or change: a mode flag, off by default, and a file path.
''' </summary>
Public Module Globals
    Public MasterMode As Boolean = False
    Public MasterFile As String = ""

End Module
