' Sorts objects by comparing them as strings and ignoring letter case, for any collection sort
' that accepts an IComparer.
Imports System.Collections

Public Class IgnoreCaseComparer
    Implements IComparer
#Region " IComparer Members "
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Return String.Compare(x, y, True)
    End Function
#End Region
End Class
