' Holds a grid row and a grid column index as dependency properties, both defaulting to zero, so
' they can be bound and styled; no range checks apply, so any integer that is set is kept.
Imports System.Windows

Public Class MatrixGridChildMonitor
  Inherits DependencyObject

  Public Shared ReadOnly GridRowProperty As DependencyProperty = DependencyProperty.Register("GridRow", GetType(Integer), GetType(MatrixGridChildMonitor), New UIPropertyMetadata(0))
  Public Shared ReadOnly GridColumnProperty As DependencyProperty = DependencyProperty.Register("GridColumn", GetType(Integer), GetType(MatrixGridChildMonitor), New UIPropertyMetadata(0))

  Public Property GridRow As Integer
    Get
      ' GetValue returns Object, so returning it as Integer relies on VB's implicit conversion.
      Return GetValue(GridRowProperty)
    End Get
    Set(ByVal value As Integer)
      SetValue(GridRowProperty, value)
    End Set
  End Property

  Public Property GridColumn As Integer
    Get
      Return GetValue(GridColumnProperty)
    End Get
    Set(ByVal value As Integer)
      SetValue(GridColumnProperty, value)
    End Set
  End Property

End Class
