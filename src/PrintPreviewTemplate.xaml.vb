' Declares the print preview view as a UserControl with no members.
Imports System.Windows.Controls

Public Class PrintPreviewView
	Inherits UserControl

End Class
