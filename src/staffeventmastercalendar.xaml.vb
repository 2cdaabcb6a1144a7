Imports System.Windows.Controls

''' <summary>
''' Interaction logic for StaffEventMasterCalendar.xaml
''' </summary>
Partial Public Class StaffEventMasterCalendar
    Inherits ViewBase
    ''' <summary>
    ''' ViewBase setup runs first; XAML-set values then override it during InitializeComponent.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
