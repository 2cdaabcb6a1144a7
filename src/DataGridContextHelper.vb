Imports System.Windows
Imports System.Windows.Controls

Public Class DataGridContextHelper
    ''' <summary>
    ''' Call once at start-up, before grids are built; a second call would override the DataGrid
    ''' metadata again, which WPF rejects with an exception.
    ''' </summary>
    Public Shared Sub InitiateDataGridColumnVisibilityHelper()

        '//registering inherited dependancy property
        FrameworkElement.DataContextProperty.AddOwner(GetType(DataGridColumn))

        ' Makes DataContext inherit on DataGrid and routes every change of it to
        ' OnDataContextChanged.
        FrameworkElement.DataContextProperty.OverrideMetadata(GetType(DataGrid),
        New FrameworkPropertyMetadata(
            Nothing,
            FrameworkPropertyMetadataOptions.Inherits,
            New System.Windows.PropertyChangedCallback(AddressOf OnDataContextChanged)))
    End Sub

    ''' <summary>
    ''' Columns are not in the visual tree and cannot inherit the grid's DataContext, so each new
    ''' value is copied onto every column, letting column bindings reach it.
    ''' </summary>
    Public Shared Sub OnDataContextChanged(ByVal d As DependencyObject,
                                     ByVal e As DependencyPropertyChangedEventArgs)
        ' Callbacks for anything other than a DataGrid are ignored.
        Dim parentDataGrid As DataGrid = TryCast(d, DataGrid)
        If parentDataGrid IsNot Nothing Then
            For Each col As DataGridColumn In parentDataGrid.Columns
                col.SetValue(FrameworkElement.DataContextProperty, e.NewValue)
            Next
        End If
    End Sub
End Class
