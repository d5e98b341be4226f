''' <summary>
''' Orders ListView items by the text of one subitem column, compared either as text or as numbers
''' and in either direction. The list view calls Compare for each pair while sorting. Descending
''' order comes from swapping the operands rather than negating the result.
''' </summary>
Public Class ListViewSorter
    Implements System.Collections.IComparer

    Public Enum sortDirection
        Ascending = SortOrder.Ascending
        Descending = SortOrder.Descending
    End Enum

    Private Column As Integer
    Private bNumeric As Boolean
    Private bDescending As Boolean

    Public Sub New(ByVal iColumn As Integer, ByVal sort As sortDirection, ByVal numeric As Boolean)
        Column = iColumn
        bDescending = sort = sortDirection.Descending
        bNumeric = numeric
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare

        Dim lvi1 As ListViewItem = CType(x, ListViewItem)
        Dim lvi2 As ListViewItem = CType(y, ListViewItem)

        ' A column index past an item's subitems throws inside the Try and is reported as equal
        ' (0). The casts above sit outside the Try.
        Try
            If bNumeric = True Then

                ' Val reads only the leading number, so "12 kg" gives 12 and text that starts
                ' without digits gives 0.
                Dim fX As Double = Val(lvi1.SubItems(Column).Text)
                Dim fY As Double = Val(lvi2.SubItems(Column).Text)

                If bDescending = True Then
                    'Sorting descending...
                    Return (fY.CompareTo(fX))
                Else
                    'Sorting ascending...
                    Return (fX.CompareTo(fY))
                End If 'Desending, ascending.

            Else
                If bDescending Then
                    Return (String.Compare(lvi2.SubItems(Column).Text, lvi1.SubItems(Column).Text))
                Else
                    Return (String.Compare(lvi1.SubItems(Column).Text, lvi2.SubItems(Column).Text))
                End If 'Desending, ascending.
            End If 'Not numeric or numeric.

        Catch ex As Exception
            'Just in case... 
            Return 0
        End Try

    End Function

End Class
