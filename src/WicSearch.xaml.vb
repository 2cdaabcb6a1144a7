' Builds a ViewBase view whose constructor runs base setup, then loads components.
Imports System.Windows.Controls

Public Class WicSearch
    Inherits ViewBase

    Public Sub New()
        MyBase.New()
        ' Runs after MyBase.New, so ViewBase construction finishes before the markup-defined
        ' components load.
        Me.InitializeComponent()
    End Sub

End Class
