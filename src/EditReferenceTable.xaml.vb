Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' This class has no members and carries no behavior of its own.
''' </summary>
Public Class EditReferenceTable
End Class
