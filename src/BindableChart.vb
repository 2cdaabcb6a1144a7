' Rebuilds the chart's series from a bound collection: each time SeriesSource is given a new
' value, all series are cleared and one Series is created per item from SeriesTemplate, with the
' item as its DataContext. SeriesTemplate has no change callback, so it must be set before
' SeriesSource to take effect. Adding to or removing from the same collection instance does not
' trigger a rebuild; only assigning a new SeriesSource value does.
Imports System.Collections
Imports System.Windows
Imports System.Windows.Controls.DataVisualization.Charting

Public Class BindableChart
    Inherits Chart

#Region "Properties"

    ''' <summary>
    ''' Default is Nothing, so the chart starts with no generated series; OnSeriesSourceChanged is
    ''' called whenever a different value is assigned.
    ''' </summary>
    Public Shared ReadOnly SeriesSourceProperty As DependencyProperty =
                           DependencyProperty.Register("SeriesSource",
                                                       GetType(IEnumerable),
                                                       GetType(BindableChart),
                                                       New PropertyMetadata(Nothing, AddressOf OnSeriesSourceChanged))

    ''' <summary>
    ''' Read only inside OnSeriesSourceChanged, so a new template shows only after the next
    ''' SeriesSource change.
    ''' </summary>
    Public Shared ReadOnly SeriesTemplateProperty As DependencyProperty =
                           DependencyProperty.Register("SeriesTemplate",
                                                       GetType(DataTemplate),
                                                       GetType(BindableChart),
                                                       New PropertyMetadata(Nothing))

#End Region

#Region "Fields"

#End Region

#Region "Constructor"

#End Region

#Region "Methods"

    Public Overloads Property SeriesSource As IEnumerable
        Get
            Return GetValue(SeriesSourceProperty)
        End Get
        Set(ByVal value As IEnumerable)
            SetValue(SeriesSourceProperty, value)
        End Set
    End Property

    Public Overloads Property SeriesTemplate As DataTemplate
        Get
            Return GetValue(SeriesTemplateProperty)
        End Get
        Set(ByVal value As DataTemplate)
            SetValue(SeriesTemplateProperty, value)
        End Set
    End Property

    Private Shared Sub OnSeriesSourceChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        DirectCast(d, BindableChart).OnSeriesSourceChanged(DirectCast(e.OldValue, IEnumerable), DirectCast(e.NewValue, IEnumerable))
    End Sub

    Protected Sub OnSeriesSourceChanged(ByVal oldValue As IEnumerable, ByVal newValue As IEnumerable)
        ' Clearing happens first, so a Nothing source or a missing template leaves the chart with
        ' no series rather than keeping the old ones.
        Series.Clear()

        If (newValue IsNot Nothing) And (SeriesTemplate IsNot Nothing) Then
            For Each item In newValue
                ' LoadContent builds a fresh object tree on each call, so every item gets its own
                ' Series; DirectCast throws if the template's root is not a Series, and the check
                ' below covers only a Nothing result.
                Dim s As Series = DirectCast(SeriesTemplate.LoadContent(), Series)
                If s IsNot Nothing Then
                    ' Bindings inside the template resolve against the item, which is how one
                    ' template produces different series.
                    s.DataContext = item
                    Series.Add(s)
                End If
            Next
        End If
    End Sub

#End Region

End Class
