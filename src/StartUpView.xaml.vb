Option Explicit On
Option Strict On
Option Infer On

Imports System.Windows.Controls

Partial Public Class StartUpView
    Inherits ViewBase

    ''' <summary>
    ''' InitializeComponent loads StartUpView.xaml, which adds no content beyond ViewBase.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
