''' Stand-in for the WPF Toolkit charting types (System.Windows.Controls.DataVisualization.Charting): a Chart that
''' shows the Series in its Series collection, laid over one another in one cell.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls

Namespace System.Windows.Controls.DataVisualization.Charting

    ''' <summary>Hosts its series: each series in Series is shown, overlaid, in the chart's area.</summary>
    Public Class Chart
        Inherits ItemsControl

#Region "Fields"
        Private ReadOnly m_Series As New ObservableCollection(Of Series)
#End Region

#Region "Constructor"
        Public Sub New()
            ItemsPanel = New ItemsPanelTemplate(New FrameworkElementFactory(GetType(Grid)))
            ItemsSource = m_Series
        End Sub
#End Region

#Region "Properties"
        ''' <summary>The series shown by the chart.</summary>
        Public ReadOnly Property Series As Collection(Of Series)
            Get
                Return m_Series
            End Get
        End Property
#End Region

    End Class

    ''' <summary>Base of the series a Chart shows; a series draws the data of its DataContext.</summary>
    Public MustInherit Class Series
        Inherits Control
    End Class

End Namespace
