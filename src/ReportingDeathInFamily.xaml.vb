Imports System.Windows.Controls

''' <summary>
''' Interaction logic for ReportingDeathInFamily.xaml
''' </summary>
Partial Public Class ReportingDeathInFamily
    Inherits UserControl
End Class
