Imports System.Windows.Controls

''' <summary>
''' Interaction logic for StaffTrainingEventDetails.xaml
''' </summary>
Partial Public Class StaffTrainingEventDetails
    Inherits ViewBase
    ''' <summary>
    ''' ViewBase's constructor runs before InitializeComponent, so the XAML can override anything it
    ''' sets.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
