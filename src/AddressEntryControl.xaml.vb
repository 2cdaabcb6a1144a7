Partial Public Class AddressEntryControl


    ''' <summary>
    ''' InitializeComponent creates cbState and cbCounty, which bind to Current, States and
    ''' Counties on the DataContext.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


End Class
