''' <summary>
''' The details part of an alert panel: shows the alert it is given as content. AlertPanel
''' scales and fades it in when the alert is clicked.
''' </summary>
Public Class AlertDetails
    Inherits ContentControl
End Class
