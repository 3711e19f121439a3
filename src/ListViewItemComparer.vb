Imports System.Windows.Forms

' Implements the manual sorting of items by columns.
Class ListViewItemComparer
    Implements IComparer
    Private col As Integer
    Private order As SortOrder
    ''' <summary>
    ''' By default, column 0, the MMSI, is sorted ascending.
    ''' </summary>
    Public Sub New()
        col = 0
        order = SortOrder.Ascending
    End Sub
    Public Sub New(ByVal column As Integer, ByVal order As SortOrder)
        col = column
        Me.order = order
    End Sub
    ''' <summary>
    ''' Returns -1, 0 or 1 for the chosen column, negated for descending order. Columns 1, 2, 5, 6
    ''' and 8 compare as text, and all others as numbers. In the vessel view these are name, call
    ''' sign, latitude, longitude and class.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        ' Initialize the CompareResult to -1.
        Dim CompareResult As Integer = -1
        Dim TempX As String
        Dim TempY As String
        TempX = CType(x, ListViewItem).SubItems(col).Text
        TempY = CType(y, ListViewItem).SubItems(col).Text

        ' Select the comparison depending on the column sorted
        Select Case col
            Case 1, 2, 5, 6, 8
                ' As the field contains a string, compare the two strings.
                CompareResult = String.Compare(TempX, TempY)
            ' A blank or non-numeric value sorts before any number, and two of them compare as text.
            Case Else
                ' As the field contains a double, compare the two doubles. Note that
                ' doubles are returned in a string as 45.1234567 so they can be converted
                ' directly as a string cast to a float. For other types of data where the
                ' string contains more than one decimal value, an alternative method such as
                ' splitting the string will be required, for example, where the string contains
                ' a version number in the format a.b.c.d, it will be necessary to split out a certain
                ' version number for comparison e.g. split using available string functions.
                Try
                    If CDbl(TempX) > CDbl(TempY) Then
                        CompareResult = 1
                    ElseIf CDbl(TempX) < CDbl(TempY) Then
                        CompareResult = -1
                    Else
                        CompareResult = 0
                    End If
                Catch ex As Exception
                    'Just in case we have a null string that cannot be converted to double
                    If IsNumeric(TempX) Then
                        CompareResult = 1
                    ElseIf IsNumeric(TempY) Then
                        CompareResult = -1
                    Else
                        CompareResult = String.Compare(TempX, TempY)
                    End If
                End Try

        End Select

        ' Reverse the comparison if descending sort order is requested.
        If order = SortOrder.Descending Then
            CompareResult *= -1
        End If

        ' Return the result of the comparison.
        Return CompareResult
    End Function
End Class
