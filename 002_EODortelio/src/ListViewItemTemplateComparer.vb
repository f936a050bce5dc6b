''' <summary>
''' ListViewItemTemplate holds the data for one list view row, and ListViewItemTemplateComparer
''' orders such rows by a single column chosen in its constructor. The sort key and direction stay
''' fixed for the comparer's lifetime, so sorting by another column or direction needs a new
''' comparer.
''' </summary>
Public Class ListViewItemTemplate
    Property Icon As System.Windows.Media.ImageSource
    Property Description As String
    Property Address As String
    Property Qty As Integer
    Property LastVisit As DateTime
    Property ID As Integer
End Class

Public Class ListViewItemTemplateComparer
    Implements IComparer(Of ListViewItemTemplate)
    ' http://stackoverflow.com/questions/4635098/wpf-sort-listview-on-button-click

    Private m_SortBy As String
    Private m_SortOrder As System.ComponentModel.ListSortDirection

    ''' <summary>
    ''' SortBy has to match one of the keys tested in Compare. Any other key, such as "ID" or
    ''' "Icon", makes every pair compare as equal.
    ''' </summary>
    Sub New(SortBy As String, Optional SortOrder As System.ComponentModel.ListSortDirection = System.ComponentModel.ListSortDirection.Ascending)
        m_SortBy = SortBy
        m_SortOrder = SortOrder
    End Sub

    Public Function Compare(x As ListViewItemTemplate, y As ListViewItemTemplate) As Integer Implements System.Collections.Generic.IComparer(Of ListViewItemTemplate).Compare
        If m_SortBy = "Description" Then
            If m_SortOrder = System.ComponentModel.ListSortDirection.Ascending Then
                ' The text columns use StrComp with vbTextCompare, so case is ignored, and
                ' descending order just swaps the two arguments.
                Return StrComp(x.Description, y.Description, vbTextCompare)
            ElseIf m_SortOrder = System.ComponentModel.ListSortDirection.Descending Then
                Return StrComp(y.Description, x.Description, vbTextCompare)
            End If
        ElseIf m_SortBy = "Address" Then
            If m_SortOrder = System.ComponentModel.ListSortDirection.Ascending Then
                Return StrComp(x.Address, y.Address, vbTextCompare)
            ElseIf m_SortOrder = System.ComponentModel.ListSortDirection.Descending Then
                Return StrComp(y.Address, x.Address, vbTextCompare)
            End If
        ElseIf m_SortBy = "Qty" Then
            If m_SortOrder = System.ComponentModel.ListSortDirection.Ascending Then
                If x.Qty < y.Qty Then
                    Return -1
                ElseIf x.Qty = y.Qty Then
                    Return 0
                ElseIf x.Qty > y.Qty Then
                    Return 1
                End If

            ElseIf m_SortOrder = System.ComponentModel.ListSortDirection.Descending Then
                If y.Qty < x.Qty Then
                    Return -1
                ElseIf y.Qty = x.Qty Then
                    Return 0
                ElseIf y.Qty > x.Qty Then
                    Return 1
                End If
            End If
        ElseIf m_SortBy = "LastVisitDate" Then
            If m_SortOrder = System.ComponentModel.ListSortDirection.Ascending Then
                Return DateTime.Compare(x.LastVisit, y.LastVisit)
            ElseIf m_SortOrder = System.ComponentModel.ListSortDirection.Descending Then
                Return DateTime.Compare(y.LastVisit, x.LastVisit)
            End If
        End If
        ' This line is reached for an unknown key or a direction other than the two handled, so
        ' such items have no defined order among themselves.
        Return 0
    End Function
End Class
