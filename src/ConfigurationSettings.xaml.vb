Imports System.Windows

''' <summary>
''' Code-behind only loads the markup; every option control is declared in the XAML.
''' </summary>
Public Class ConfigurationSettings
    Inherits ViewBase

    Public Sub New()
        'This call is required by the designer.
        InitializeComponent()
    End Sub

End Class
