' Sorts the event display date column through the view model instead of the data grid's own sort,
' and re-applies that column's arrow after bound data updates, using the column and direction
' remembered between handlers.
Imports System.ComponentModel
Imports Tormevo.Clinic.ViewModel
Imports System.Windows.Controls
Imports System.Windows.Data
Partial Public Class VendorFolder
    Inherits Tormevo.Clinic.View.ViewBase

    Private m_CurrentSortColumn As DataGridColumn
    Private m_CurrentSortDirection As ListSortDirection

    ''' <summary>
    ''' Restores the remembered direction whenever a binding target updates; does nothing until a
    ''' date sort has happened.
    ''' </summary>
    Private Sub VendorEvents_TargetUpdated(ByVal sender As Object, ByVal e As DataTransferEventArgs)
        If m_CurrentSortColumn IsNot Nothing Then
            m_CurrentSortColumn.SortDirection = m_CurrentSortDirection
        End If
    End Sub
    Private Sub VendorEvent_Sorting(ByVal sender As Object, e As System.Windows.Controls.DataGridSortingEventArgs)

        Dim _vm As Tormevo.Clinic.ViewModel.VendorFolder = DirectCast(Me.DataContext, Tormevo.Clinic.ViewModel.VendorFolder)
        Dim newSortDirection As ListSortDirection
        Dim _AscendingSortDirection As Boolean

        ' Only the date column is intercepted; setting Handled skips the grid's own sort, and
        ' other columns sort normally.
        If e.Column.SortMemberPath = "EventDisplayDate" Then
            m_CurrentSortColumn = e.Column
            e.Handled = True
            ' Descending flips to Ascending, while Ascending or no direction gives Descending, so
            ' the first click sorts descending.
            newSortDirection = If(e.Column.SortDirection = ListSortDirection.Descending, ListSortDirection.Ascending, ListSortDirection.Descending)
            _AscendingSortDirection = (newSortDirection = ListSortDirection.Ascending)
            _vm.SortGrid(_AscendingSortDirection)
            m_CurrentSortColumn.SortDirection = Nothing
            e.Column.SortDirection = newSortDirection
            m_CurrentSortColumn = e.Column
            m_CurrentSortDirection = newSortDirection
        End If

    End Sub

End Class
