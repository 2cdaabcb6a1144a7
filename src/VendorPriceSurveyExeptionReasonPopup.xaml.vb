''' <summary>
''' The XAML root supplies the ViewBase base, and this class holds no logic.
''' </summary>
Public Class VendorPriceSurveyExeptionReasonPopup

End Class
