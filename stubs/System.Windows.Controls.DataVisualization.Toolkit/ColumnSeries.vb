''' Stand-in for the WPF Toolkit's ColumnSeries (System.Windows.Controls.DataVisualization.Charting): draws one
''' column per item of ItemsSource, its height the item's DependentValuePath value, labelled with its
''' IndependentValuePath value, scaled to the tallest column, with the Title above.
Imports System.Collections
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Media

Namespace System.Windows.Controls.DataVisualization.Charting

    ''' <summary>A series drawn as columns, one per data item.</summary>
    Public Class ColumnSeries
        Inherits Series

#Region "Dependency properties"
        Public Shared ReadOnly ItemsSourceProperty As DependencyProperty = DependencyProperty.Register("ItemsSource", GetType(IEnumerable), GetType(ColumnSeries), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.AffectsRender))
        Public Shared ReadOnly TitleProperty As DependencyProperty = DependencyProperty.Register("Title", GetType(Object), GetType(ColumnSeries), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.AffectsRender))
#End Region

#Region "Properties"
        Public Property ItemsSource As IEnumerable
            Get
                Return DirectCast(GetValue(ItemsSourceProperty), IEnumerable)
            End Get
            Set(value As IEnumerable)
                SetValue(ItemsSourceProperty, value)
            End Set
        End Property

        Public Property Title As Object
            Get
                Return GetValue(TitleProperty)
            End Get
            Set(value As Object)
                SetValue(TitleProperty, value)
            End Set
        End Property

        ''' <summary>The item property giving a column's label.</summary>
        Public Property IndependentValuePath As String
        ''' <summary>The item property giving a column's height.</summary>
        Public Property DependentValuePath As String
#End Region

#Region "Drawing"
        ''' <summary>
        ''' Unlike the WPF Toolkit, which lays columns out against a value axis, colours them from
        ''' the chart's palette and shows Title in the legend, this stub draws plain SteelBlue
        ''' columns scaled to the largest value, with Title as text above them and no axis.
        ''' </summary>
        Protected Overrides Sub OnRender(drawingContext As DrawingContext)
            MyBase.OnRender(drawingContext)
            If ItemsSource Is Nothing OrElse ActualWidth <= 0 OrElse ActualHeight <= 0 Then Return
            Dim items = ItemsSource.Cast(Of Object)().ToList()
            Dim values = items.Select(Function(item) Convert.ToDouble(ValueOf(item, DependentValuePath), CultureInfo.InvariantCulture)).ToList()
            Const textHeight As Double = 16
            drawingContext.DrawText(MakeText(Convert.ToString(Title)), New Point(0, 0))
            If items.Count = 0 Then Return
            Dim top = values.Max()
            Dim columnWidth = ActualWidth / items.Count
            Dim plotHeight = Math.Max(0, ActualHeight - 2 * textHeight)
            For i = 0 To items.Count - 1
                ' Negative values get zero height here, whereas the toolkit draws such columns
                ' below its zero line.
                Dim height = If(top > 0, Math.Max(0, values(i)) / top * plotHeight, 0)
                drawingContext.DrawRectangle(Brushes.SteelBlue, Nothing, New Rect(i * columnWidth + 2, textHeight + plotHeight - height, Math.Max(0, columnWidth - 4), height))
                drawingContext.DrawText(MakeText(Convert.ToString(ValueOf(items(i), IndependentValuePath))), New Point(i * columnWidth + 2, ActualHeight - textHeight))
            Next
        End Sub

        Private Shared Function ValueOf(item As Object, path As String) As Object
            If String.IsNullOrEmpty(path) Then Return item
            Return item.GetType().GetProperty(path).GetValue(item, Nothing)
        End Function

        Private Function MakeText(text As String) As FormattedText
            Return New FormattedText(If(text, ""), CultureInfo.CurrentUICulture, FlowDirection.LeftToRight, New Typeface("Segoe UI"), 11, Brushes.Black, VisualTreeHelper.GetDpi(Me).PixelsPerDip)
        End Function
#End Region

    End Class

End Namespace
