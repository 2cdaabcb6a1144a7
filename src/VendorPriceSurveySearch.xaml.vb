''' <summary>
''' Empty view deriving from ViewBase; all behavior comes from the base.
''' </summary>
Public Class VendorPriceSurveySearch
    Inherits ViewBase

End Class
