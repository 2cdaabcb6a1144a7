Imports System.Windows

''' <summary>
''' Attached properties that pass a calendar cell's column count and container size into its
''' EventLayoutWrapper DataContext. Values move only when a property changes. If the DataContext is
''' set after the property, the wrapper does not get the value until the property changes again.
''' Defaults (1 column, 0 size) are never pushed.
''' </summary>
Public Class MasterCalendarAttached
  Inherits DependencyObject
  Public Shared ReadOnly ColumnCountProperty As DependencyProperty = DependencyProperty.RegisterAttached(Name:="ColumnCount",
                                                                                                    propertyType:=GetType(Integer),
                                                                                                    ownerType:=GetType(MasterCalendarAttached),
                                                                                                    defaultMetadata:= _
                                                                                                      New UIPropertyMetadata(defaultvalue:=1,
                                                                                                                             propertyChangedCallback:=AddressOf OnColumnCountChanged))

  ''' <summary>
  ''' Pushes the new column count into the cell's layout wrapper; non-elements and other
  ''' DataContexts are ignored.
  ''' </summary>
  Public Shared Sub OnColumnCountChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)

    ' check the target object is a framework element
    Dim fe As FrameworkElement = TryCast(sender, FrameworkElement)

    ' should never happen
    If fe Is Nothing Then Exit Sub

    ' The DataContext is read at change time and is not stored.
    Dim WR As EventLayoutWrapper = TryCast(fe.DataContext, EventLayoutWrapper)

    ' should never happen
    If WR Is Nothing Then Exit Sub

    ' Only a change notification reaches this line, so assigning the same count again does not
    ' re-push it.
    WR.ColumnCount = CInt(e.NewValue)

  End Sub

  ' <summary>
  ' Gets the ColumnCount property.  This dependency property 
  ' indicates the number of columns the control should have 
  ' </summary>
  Public Shared Function GetColumnCount(ByVal element As DependencyObject) As Integer

    Return CInt(element.GetValue(ColumnCountProperty))

  End Function

  ' <summary>
  ' Sets the ColumnCount property.  This dependency property 
  ' indicates the number of columns the control should have 
  ' </summary>
  Public Shared Sub SetColumnCount(ByVal element As DependencyObject, ByVal value As Integer)

    element.SetValue(ColumnCountProperty, value)

  End Sub


  ''' <summary>
  ''' Height of the containing control, pushed into the layout wrapper whenever it changes.
  ''' </summary>
  Public Shared ReadOnly ContainerHeightProperty As DependencyProperty = DependencyProperty.RegisterAttached(Name:="ContainerHeight",
                                                                                                    propertyType:=GetType(Double),
                                                                                                    ownerType:=GetType(MasterCalendarAttached),
                                                                                                    defaultMetadata:= _
                                                                                                      New UIPropertyMetadata(defaultvalue:=0.0,
                                                                                                                             propertyChangedCallback:=AddressOf OnContainerHeightChanged))

  ''' <summary>
  ''' Same pattern as OnColumnCountChanged, for the container height.
  ''' </summary>
  Public Shared Sub OnContainerHeightChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)

    ' check the target object is a framework element
    Dim fe As FrameworkElement = TryCast(sender, FrameworkElement)

    ' should never happen
    If fe Is Nothing Then Exit Sub

    Dim WR As EventLayoutWrapper = TryCast(fe.DataContext, EventLayoutWrapper)

    ' should never happen
    If WR Is Nothing Then Exit Sub

    ' The wrapper receives the height as given; no range check is made, so zero or negative values
    ' pass through.
    WR.ContainerHeight = CDbl(e.NewValue)

  End Sub

  ' <summary>
  ' Gets the ContainerHeight property.  This dependency property 
  ' indicates the height of the containing control 
  ' </summary>
  Public Shared Function GetContainerHeight(ByVal element As DependencyObject) As Double

    Return CDbl(element.GetValue(ContainerHeightProperty))

  End Function

  ' <summary>
  ' Sets the ContainerHeight property.  This dependency property 
  ' indicates the height of the containing control 
  ' </summary>
  Public Shared Sub SetContainerHeight(ByVal element As DependencyObject, ByVal value As Double)

    element.SetValue(ContainerHeightProperty, value)

  End Sub


  ''' <summary>
  ''' Width of the containing control, pushed into the layout wrapper whenever it changes.
  ''' </summary>
  Public Shared ReadOnly ContainerWidthProperty As DependencyProperty = DependencyProperty.RegisterAttached(Name:="ContainerWidth",
                                                                                                    propertyType:=GetType(Double),
                                                                                                    ownerType:=GetType(MasterCalendarAttached),
                                                                                                    defaultMetadata:= _
                                                                                                      New UIPropertyMetadata(defaultvalue:=0.0,
                                                                                                                             propertyChangedCallback:=AddressOf OnContainerWidthChanged))

  ''' <summary>
  ''' Same pattern as OnColumnCountChanged, for the container width.
  ''' </summary>
  Public Shared Sub OnContainerWidthChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)

    ' check the target object is a framework element
    Dim fe As FrameworkElement = TryCast(sender, FrameworkElement)

    ' should never happen
    If fe Is Nothing Then Exit Sub

    Dim WR As EventLayoutWrapper = TryCast(fe.DataContext, EventLayoutWrapper)

    ' should never happen
    If WR Is Nothing Then Exit Sub

    ' The wrapper receives the width as given; no range check is made, so zero or negative values
    ' pass through.
    WR.ContainerWidth = CDbl(e.NewValue)

  End Sub

  ' <summary>
  ' Gets the ContainerWidth property.  This dependency property 
  ' indicates the width of the containing control 
  ' </summary>
  Public Shared Function GetContainerWidth(ByVal element As DependencyObject) As Double

    Return CDbl(element.GetValue(ContainerWidthProperty))

  End Function

  ' <summary>
  ' Sets the ContainerWidth property.  This dependency property 
  ' indicates the width of the containing control 
  ' </summary>
  Public Shared Sub SetContainerWidth(ByVal element As DependencyObject, ByVal value As Double)

    element.SetValue(ContainerWidthProperty, value)

  End Sub

End Class
