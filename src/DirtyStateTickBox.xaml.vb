' Subclasses CheckBox without adding any members or behavior.
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

Public Class DirtyStateTickBox
    Inherits CheckBox

End Class
