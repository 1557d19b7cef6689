Imports System.Collections
Imports System.Windows.Forms
Imports System

''' <summary>
''' Compares two ListViewItems by the text of one subitem column: as dates when both texts parse,
''' otherwise as strings.
''' </summary>
Class ListViewItemComparer
    Implements IComparer
    Private col As Integer
    Private _sort As SortOrder

    ''' <summary>
    ''' _sort keeps SortOrder's default of None, which is not Ascending, so this comparer sorts in
    ''' descending order.
    ''' </summary>
    Public Sub New()
        col = 0
    End Sub
    Public Sub New(ByVal column As Integer, ByVal mySort As SortOrder)
        col = column
        _sort = mySort
    End Sub

    ''' <summary>
    ''' If either text fails to parse, the FormatException sends the whole pair to the string
    ''' comparison.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Try
            Dim dt1 As DateTime = DateTime.Parse(CType(x, ListViewItem).SubItems(col).Text)
            Dim dt2 As DateTime = DateTime.Parse(CType(y, ListViewItem).SubItems(col).Text)

            If _sort = SortOrder.Ascending Then
                Return Date.Compare(dt1, dt2)
            Else
                ' Descending order swaps the arguments instead of negating the result.
                Return Date.Compare(dt2, dt1)
            End If

        Catch fe As FormatException
            'Error parsing the strings into dates; compare them as regular strings.
            If _sort = SortOrder.Ascending Then
                Return String.Compare( _
                    CType(x, ListViewItem).SubItems(col).Text, _
                    CType(y, ListViewItem).SubItems(col).Text)
            Else
                Return String.Compare( _
                    CType(y, ListViewItem).SubItems(col).Text, _
                    CType(x, ListViewItem).SubItems(col).Text)
            End If
        End Try
    End Function
End Class
