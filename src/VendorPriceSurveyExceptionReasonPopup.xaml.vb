Imports System.Windows.Controls
Imports Tormevo.Framework.Base
Imports Tormevo.Framework

''' <summary>
''' Markup must name this class as spelled here, not as the file is named.
''' </summary>
Partial Public Class VendorPriceSurveyExeptionReasonPopup

End Class
