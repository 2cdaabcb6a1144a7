' Declares the ProxyControlView class, which adds no members of its own.
Imports System.Windows.Controls

Public Class ProxyControlView
End Class
