' An empty Page subclass that gives shell pages a shared base type.
Imports System.Windows.Controls

Public Class ShellBase
  Inherits Page

End Class
