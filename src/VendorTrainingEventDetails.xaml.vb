Imports System.Windows.Controls

''' <summary>
''' Interaction logic for VendorTrainingEventDetails.xaml
''' </summary>
Partial Public Class VendorTrainingEventDetails
    Inherits ViewBase
    ''' <summary>
    ''' ViewBase's constructor runs first, so XAML values override its defaults here.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
