Imports System.Windows.Controls

''' <summary>
''' Interaction logic for ReScheduleInMassPrint.xaml
''' </summary>
Partial Public Class ReScheduleInMassPrint
    Inherits UserControl
    ''' <summary>
    ''' This class loads its own XAML, separate from ReScheduleInMass below.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class

''' <summary>
''' Interaction logic for ReScheduleInMass.xaml
''' </summary>
Partial Public Class ReScheduleInMass
    Inherits UserControl
    ''' <summary>
    ''' Named elements are Nothing until InitializeComponent runs; touch them only afterwards.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
