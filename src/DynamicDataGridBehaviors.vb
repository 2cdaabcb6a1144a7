' Supplies attached properties that build DataGrid columns at run time. ShowDeleteColumn inserts,
' shows or collapses a button column at index 0 whose header is "Delete", styled by the resource
' key held in DeleteButtonStyleName. AutoGenerateReferenceTableDataGrid subscribes the grid to
' DataContextChanged. Each new data context is read as an EditReferenceTableVM and rebuilds every
' column except the delete column from its ItemList table. Hidden names are skipped, and each data
' column becomes a foreign-key, check-box, image or text column. Rebuilding keeps the delete
' column and detection looks only at index 0, so the two properties work together while the delete
' column stays first.
Imports System.Windows
Imports System.Windows.Controls
Imports System.ComponentModel
Imports Tormevo.Clinic.ViewModel
Imports System.Windows.Data

Public Class DynamicDataGridBehaviors

#Region "Constants"
    Const IDColumnName As String = "ID"
#End Region

#Region "Dependency Properties"

    ''' <summary>
    ''' Attached Boolean with a default of False. Each change runs ShowDeleteColumnPropertyChanged
    ''' against the target, which casts it to DataGrid.
    ''' </summary>
    Public Shared ReadOnly ShowDeleteColumnProperty As _
      DependencyProperty = DependencyProperty.RegisterAttached( _
      "ShowDeleteColumn", _
      GetType(Boolean), _
      GetType(DynamicDataGridBehaviors), _
      New UIPropertyMetadata(False, AddressOf ShowDeleteColumnPropertyChanged))


    ''' <summary>
    ''' Attached resource key for the delete button's style. It is read only when the delete column
    ''' is first created, and its change callback does nothing, so later changes do not restyle an
    ''' existing column.
    ''' </summary>
    Public Shared ReadOnly DeleteButtonStyleNameProperty As _
      DependencyProperty = DependencyProperty.RegisterAttached( _
        "DeleteButtonStyleName", GetType(String), _
        GetType(DynamicDataGridBehaviors), _
        New UIPropertyMetadata(Nothing, AddressOf OnDeleteButtonStyleNameChanged))

    ''' <summary>
    ''' Attached Boolean that, when True, makes the grid rebuild its columns on every DataContext
    ''' change; setting it back to False unsubscribes.
    ''' </summary>
    Public Shared ReadOnly AutoGenerateReferenceTableDataGridProperty As _
        DependencyProperty = DependencyProperty.RegisterAttached( _
        "AutoGenerateReferenceTableDataGrid", _
        GetType(Boolean), _
        GetType(DynamicDataGridBehaviors), _
        New UIPropertyMetadata(False, AddressOf OnAutoGenerateReferenceTableDataGridChanged))

#End Region

#Region "ShowDeleteColumn property change handler"

    Private Shared Sub ShowDeleteColumnPropertyChanged( _
        ByVal source As DependencyObject, _
        ByVal e As DependencyPropertyChangedEventArgs)

        Dim dataGrid As DataGrid = CType(source, DataGrid)
        Dim deleteColumn As DataGridTemplateColumn = Nothing
        Dim isDeleteCulumnExisted As Boolean = False

        ' A grid with no columns yet is left untouched, so the delete column can only be added
        ' once the grid already has at least one column.
        If dataGrid.Columns.Count = 0 Then Return

        ' Try detect if delete column already exists
        If TypeOf (dataGrid.Columns(0)) Is DataGridTemplateColumn Then
            deleteColumn = CType(dataGrid.Columns(0), DataGridTemplateColumn)
            ' Detection needs both a template column at index 0 and the exact header text
            ' "Delete". Any other first column means the delete column counts as absent, and a new
            ' one is inserted.
            If deleteColumn.Header.ToString() = "Delete" Then
                isDeleteCulumnExisted = True
            End If
        End If

        ' True shows an existing delete column or creates one. False only collapses an existing
        ' one and never removes it, so toggling back and forth keeps a single column.
        If CBool(e.NewValue) Then

            ' Showing delete column
            If isDeleteCulumnExisted Then
                deleteColumn.Visibility = Visibility.Visible
            Else
                ' Create and add Delete column to DataGrid
                Dim deleteButtonCellFactory As New FrameworkElementFactory(GetType(Button))
                ' Get IconButtonStyle name from DeleteButtonStyleName
                ' dependency property
                Dim styleName As Object = _
                  dataGrid.GetValue(DeleteButtonStyleNameProperty)
                ' With no DeleteButtonStyleName set, the style key falls back to
                ' "DeleteIconButton".
                If styleName Is Nothing Then
                    styleName = "DeleteIconButton"
                End If

                ' Set Delete button content & style
                deleteButtonCellFactory.SetValue( _
                  ContentControl.ContentProperty, "Delete")
                ' A resource reference rather than a fixed style lets the style resolve through
                ' the button's resource lookup when the template is instantiated, and follow later
                ' changes to that resource.
                deleteButtonCellFactory.SetResourceReference( _
                  FrameworkElement.StyleProperty, styleName)

                ' The header "Delete" is the marker that both the detection above and the column
                ' rebuild in OnDataContextChanged rely on.
                deleteColumn = New DataGridTemplateColumn With _
                    {.Header = "Delete"}
                deleteColumn.CellTemplate = _
                    New DataTemplate() With _
                    {.VisualTree = deleteButtonCellFactory}

                ' Inserting at index 0 keeps the column where the detection check looks for it on
                ' the next change.
                dataGrid.Columns.Insert(0, deleteColumn)
            End If
        Else
            ' Hiding delete column
            If isDeleteCulumnExisted Then
                deleteColumn.Visibility = Visibility.Collapsed
            End If

        End If
    End Sub


#End Region

#Region "ShowDeleteColumn"
    Public Shared Sub SetShowDeleteColumn( _
        ByVal element As DependencyObject, _
        ByVal value As Boolean)
        element.SetValue(ShowDeleteColumnProperty, value)
    End Sub

    Public Shared Function GetShowDeleteColumn( _
        ByVal element As DependencyObject, _
        ByVal value As Boolean) As Boolean
        Return CBool(element.GetValue(ShowDeleteColumnProperty))
    End Function

#End Region


#Region "Delete Button Style Name"

    Public Shared Sub OnDeleteButtonStyleNameChanged( _
        ByVal sender As DependencyObject, _
        ByVal e As DependencyPropertyChangedEventArgs)
    End Sub

    Public Shared Function GetDeleteButtonStyleName( _
        ByVal element As DependencyObject) As String

        Return (TryCast(element.GetValue(DeleteButtonStyleNameProperty), String))
    End Function

    Public Shared Sub SetDeleteButtonStyleName( _
        ByVal element As DependencyObject, ByVal value As String)

        element.SetValue(DeleteButtonStyleNameProperty, value)
    End Sub

#End Region

#Region "AutoGenerateReferenceTableDataGrid"

    ''' <summary>
    ''' The cast means only DataGrid targets are supported. The callback runs only when the value
    ''' actually changes, so True adds a single DataContextChanged subscription and False removes
    ''' it.
    ''' </summary>
    Public Shared Sub OnAutoGenerateReferenceTableDataGridChanged( _
        ByVal sender As DependencyObject, _
        ByVal e As DependencyPropertyChangedEventArgs)

        Dim targetGrid As DataGrid = CType(sender, DataGrid)
        If Convert.ToBoolean(e.NewValue) Then
            AddHandler targetGrid.DataContextChanged, _
                New DependencyPropertyChangedEventHandler(AddressOf OnDataContextChanged)
        Else
            RemoveHandler targetGrid.DataContextChanged, _
                New DependencyPropertyChangedEventHandler(AddressOf OnDataContextChanged)
        End If

    End Sub

    Public Shared Function GetAutoGenerateReferenceTableDataGrid( _
        ByVal element As DependencyObject) As Boolean
        Return Convert.ToBoolean(element.GetValue(DynamicDataGridBehaviors.AutoGenerateReferenceTableDataGridProperty))
    End Function

    Public Shared Sub SetAutoGenerateReferenceTableDataGrid( _
        ByVal element As DependencyObject, _
        ByVal value As Boolean)
        element.SetValue(DynamicDataGridBehaviors.AutoGenerateReferenceTableDataGridProperty, value)
    End Sub

    Private Shared Sub OnDataContextChanged( _
    ByVal sender As Object, _
    ByVal e As DependencyPropertyChangedEventArgs)

        Dim dataGrid As DataGrid = CType(sender, DataGrid)

        If (e.NewValue Is Nothing) Then
            Return
        End If

        ' The new data context is expected to be an EditReferenceTableVM. Its ItemList supplies
        ' the columns, and GetColumnNamesToHide is keyed by that table's TableName.
        Dim referenceTableVM As EditReferenceTableVM = DirectCast(e.NewValue, EditReferenceTableVM)
        Dim referenceTableData As DataTable = referenceTableVM.ItemList
        Dim hideColumnList As List(Of String) = referenceTableVM.GetColumnNamesToHide(referenceTableData.TableName)

        ' Removing generated columns
        For columnIndex As Integer = dataGrid.Columns.Count - 1 To 0 Step -1
            ' Walking backward keeps RemoveAt from shifting columns not yet visited. The header
            ' compare ignores case, so a column titled "Delete" or "DELETE" survives the rebuild.
            If dataGrid.Columns(columnIndex).Header.ToString.ToLower <> "delete" Then
                dataGrid.Columns.RemoveAt(columnIndex)
            End If
        Next

        ' Schema rows are optional. When present, they are matched on the Column_Name field and
        ' supply a Data_Type that is used only to format dates.
        Dim referenceTableDataColumnInfo As DataTable = referenceTableVM.TableColumnSchemaInformation

        For Each col As DataColumn In referenceTableData.Columns

            Dim colName As String = col.ColumnName

            ' IndexOf compares names exactly, so a hide entry must match the column name's case to
            ' suppress it.
            If hideColumnList.IndexOf(col.ColumnName) = -1 Then
                If referenceTableVM.IsForeignKeyColumn(col.ColumnName) Then
                    ' A foreign-key cell shows text produced by
                    ' ForeignKeyToValueFromDataSetConverter from two inputs: ReferenceTableData on
                    ' the data context of the nearest UserControl ancestor, and the row's own key
                    ' value. The column name is passed as the converter parameter.
                    Dim textBlockMultiBin As New System.Windows.Data.MultiBinding
                    Dim templateColumn As New System.Windows.Controls.DataGridTemplateColumn
                    Dim FKConvertor As New ForeignKeyToValueFromDataSetConverter
                    Dim dataTemplate As New DataTemplate()
                    Dim factory As New FrameworkElementFactory(GetType(TextBlock))
                    Dim RefDataTableBinding As New Binding("DataContext.ReferenceTableData")
                    ' FindAncestor with level 1 takes the first UserControl above the cell, so the
                    ' grid must sit inside one whose DataContext exposes ReferenceTableData.
                    RefDataTableBinding.RelativeSource = New RelativeSource(RelativeSourceMode.FindAncestor, GetType(UserControl), 1)
                    Dim valueBinding As New Binding(colName)
                    textBlockMultiBin.Converter = FKConvertor
                    textBlockMultiBin.ConverterParameter = colName
                    textBlockMultiBin.Bindings.Add(RefDataTableBinding)
                    textBlockMultiBin.Bindings.Add(valueBinding)
                    factory.SetBinding(TextBlock.TextProperty, textBlockMultiBin)
                    templateColumn.Header = colName
                    dataTemplate.VisualTree = factory
                    templateColumn.CellTemplate = dataTemplate
                    dataGrid.Columns.Add(templateColumn)
                Else
                    ' Setup data binding
                    Dim dataBinding As New System.Windows.Data.Binding(colName)
                    If Not referenceTableDataColumnInfo Is Nothing AndAlso referenceTableDataColumnInfo.Rows.Count > 0 Then
                        ' grab the value from the schema column
                        Dim results As IEnumerable(Of DataRow) = referenceTableDataColumnInfo.Rows.Cast(Of DataRow) _
                            .Where(Function(dr) dr("Column_Name").ToString() = colName)

                        ' Only the first matching schema row counts. Take(1) before
                        ' SingleOrDefault keeps duplicate rows from throwing, and no match gives
                        ' Nothing, which leaves the binding unformatted.
                        Dim schemaValue As Object = results.Select(Function(dr) dr("Data_Type")).Take(1).SingleOrDefault()

                        If schemaValue IsNot Nothing Then
                            ' and finally use it on the binding
                            Select Case schemaValue.ToString.ToLower
                                ' The comparison uses the lower-cased Data_Type, so both "DATE"
                                ' and "date" give a month-day-year format with dashes.
                                Case "date"
                                    dataBinding.StringFormat = "MM-dd-yyyy"
                                Case Else
                                    ' NOOP
                            End Select
                        End If
                    End If
                    ' Define column
                    Select Case col.DataType
                        ' The DataColumn's .NET type picks the column kind. For example, a Boolean
                        ' "Active" column becomes a check box and a Byte() column becomes an
                        ' image. Anything else, dates included, becomes a text column using the
                        ' binding built above.
                        Case GetType(Boolean)
                            Dim columnCheckBox As New DataGridCheckBoxColumn
                            columnCheckBox.Binding = dataBinding
                            columnCheckBox.Header = col.ColumnName
                            dataGrid.Columns.Add(columnCheckBox)

                        Case GetType(Byte())
                            Dim columnConverter As New ByteArrayToImageConverter()
                            ' Byte arrays pass through ByteArrayToImageConverter into an Image
                            ' cell, and sorting is turned off for that column.
                            dataBinding.Converter = columnConverter
                            Dim columnIcon As DataGridTemplateColumn = DynamicDataGridBehaviors.CreateImageColumn(dataBinding)
                            columnIcon.Header = col.ColumnName
                            columnIcon.CanUserSort = False
                            dataGrid.Columns.Add(columnIcon)
                        Case Else
                            Dim columnText As New DataGridTextColumn
                            columnText.Binding = dataBinding
                            columnText.Header = col.ColumnName
                            dataGrid.Columns.Add(columnText)
                    End Select
                End If
            End If
        Next

    End Sub
#End Region

#Region "Private Methods"

    ' Create DataGridTemplateColumn with Image from BindingData
    Private Shared Function CreateImageColumn(bd As System.Windows.Data.Binding) As DataGridTemplateColumn
        ' Builds a template column whose cells are Image elements fed by the given binding. Each
        ' image is capped at 50 by 50 device-independent units, so large images cannot stretch the
        ' rows.
        Dim dgTemplateColumn As New DataGridTemplateColumn()

        Dim fef As New FrameworkElementFactory(GetType(Image))

        fef.SetValue(Image.SourceProperty, bd)
        fef.SetValue(FrameworkElement.MaxHeightProperty, 50.0R)
        fef.SetValue(FrameworkElement.MaxWidthProperty, 50.0R)

        Dim imageCellTemplate As New DataTemplate()
        imageCellTemplate.VisualTree = fef
        dgTemplateColumn.CellTemplate = imageCellTemplate
        Return dgTemplateColumn
    End Function

#End Region

End Class
