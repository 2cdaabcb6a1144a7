Imports Tormevo.Framework.Base
Imports Tormevo.Framework

''' <summary>
''' Markup naming this class must use this exact name.
''' </summary>
Public Class FiftyPercentAnalysisPopup
End Class
