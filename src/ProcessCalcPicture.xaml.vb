' ViewBase-derived view that simply loads its XAML markup when it is constructed.
Imports System.Windows

Public Partial Class ProcessCalcPicture
    Inherits ViewBase

    Public Sub New()
        InitializeComponent()
    End Sub
End Class
