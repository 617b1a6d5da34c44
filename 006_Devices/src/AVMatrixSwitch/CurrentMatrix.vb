Namespace AVMatrixSwitch
  ''' <summary>
  ''' repository for the Matrix Switch era, Shell Object for Valid Matrices and Methods to Manipulate
  ''' </summary>
  ''' <remarks></remarks>
  Public Class CurrentMatrix
    Private Shared _matrix As AVMatrixSwitchBase

    Public Shared Event NotifyMatrixChanged(ByVal sender As AVMatrixSwitchBase, ByVal e As EventArgs)

    Public Shared Property Matrix() As AVMatrixSwitchBase
      Get
        Return _matrix
      End Get
      Set(ByVal value As AVMatrixSwitchBase)
        ' The notice is raised on every set, even for the same value or Nothing. The sender is the
        ' new matrix.
        _matrix = value
        RaiseEvent NotifyMatrixChanged(_matrix, EventArgs.Empty)
      End Set
    End Property

  End Class
End Namespace
