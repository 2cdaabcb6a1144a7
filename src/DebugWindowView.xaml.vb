' Floating debug panel that lists published binding errors and carries an ExportToExcelEnabled
' flag, a dependency property that defaults to False.
Imports System.Windows

Partial Public Class DebugWindow
    Inherits FloatingWindowViewBase

    Public Shared ReadOnly ExportToExcelEnabledProperty As DependencyProperty = DependencyProperty.Register("ExportToExcelEnabled", GetType(Boolean), GetType(DebugWindow), New PropertyMetadata(False))

    Public Property ExportToExcelEnabled As Boolean
        Get
            Return GetValue(ExportToExcelEnabledProperty)
        End Get
        Set(value As Boolean)
            SetValue(ExportToExcelEnabledProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Lists each binding error that BindingErrorTraceListener publishes while this window is open.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' Subscribing with UIThread marshals each published string to the UI thread. Each string
        ' becomes one list item, even when it was published from another thread.
        Tormevo.Clinic.ViewModel.EventAggregatorservice.EventService.GetEvent(Of Tormevo.Clinic.ViewModel.FloatingWindowEvents.BindingErrorEvent)().Subscribe(AddressOf ErrorMessagesListBox.Items.Add, Microsoft.Practices.Composite.Presentation.Events.ThreadOption.UIThread)
    End Sub

End Class
