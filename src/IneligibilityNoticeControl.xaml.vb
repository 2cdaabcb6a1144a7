Imports System.Windows.Controls

''' <summary>
''' Interaction logic for IneligibilityNoticeControl.xaml
''' </summary>
Partial Public Class IneligibilityNoticeView
    Inherits UserControl
End Class
