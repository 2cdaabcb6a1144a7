Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Dietary contact layout on ViewBase: a framed, empty two-row grid.
''' </summary>
Public Class DietaryContact
    Inherits ViewBase

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

End Class
