''' <summary>
''' The XAML root supplies the UserControl base, and this class holds no logic.
''' </summary>
Public Class VendorPriceSurveyExeptionReasonPopup

End Class
