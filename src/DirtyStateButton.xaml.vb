' Subclasses Button without adding any members or behavior.
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

Public Class DirtyStateButton
    Inherits Button

End Class
