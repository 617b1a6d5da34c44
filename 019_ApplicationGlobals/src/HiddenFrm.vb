' Declares HiddenFrm with an empty class body that adds no members.
Imports System.Windows.Forms

Public Class HiddenFrm

End Class
