' Declares a label type that adds nothing to ContentControl's own behaviour.
Imports System.Windows.Controls

Public Class DayControlLabel
    Inherits ContentControl
End Class
