''' <summary>
''' Pairs a display text with an integer value; a Nothing value leaves Value at 0.
''' </summary>
<Serializable()> Public class SpinnerItem
    Public Sub New(ByVal ItemText As String, ByVal ItemValue As Object)
        Me.Text = ItemText
        ' Conversion throws when ItemValue cannot become an Integer, such as "abc".
        If ItemValue IsNot Nothing Then Me.Value = _
            CType(ItemValue, Integer)
    End Sub
    Public Text As String
    Public Value As Integer
End Class
