''' <summary>
''' Grid rows bind to Results on the DataContext, and users may delete rows.
''' </summary>
Public Class VendorPriceSurveysView
    Inherits ViewBase

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()


    End Sub


End Class
