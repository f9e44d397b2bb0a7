''' <summary>
''' Sorts ListView items by the text of one column, ascending or descending as the ListView's
''' Sorting says.
''' </summary>
Public Class ListViewItemComparer
    Implements IComparer

    Private _column As Integer

    Public Sub New(ByVal column As Integer)
        _column = column
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim itemX As ListViewItem = CType(x, ListViewItem)
        Dim itemY As ListViewItem = CType(y, ListViewItem)
        Dim textX As String = ""
        Dim textY As String = ""
        Dim result As Integer

        If _column < itemX.SubItems.Count Then textX = itemX.SubItems(_column).Text
        If _column < itemY.SubItems.Count Then textY = itemY.SubItems(_column).Text
        result = String.Compare(textX, textY)

        If itemX.ListView IsNot Nothing AndAlso itemX.ListView.Sorting = SortOrder.Descending Then
            result = -result
        End If
        Return result
    End Function

End Class
