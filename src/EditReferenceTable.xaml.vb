' Declares two classes that have no members, constructors or behavior.
Imports System.Windows
Imports System.Windows.Controls

Public Class EditReferenceTable
End Class

Public Class EditReferenceTableControl

End Class
