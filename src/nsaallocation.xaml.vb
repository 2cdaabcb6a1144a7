''' <summary>
''' Interaction logic for NsaAllocation.xaml
''' </summary>
Partial Public Class NsaAllocation
    Inherits ViewBase


End Class
