' Declares an empty class; the file imports the Expression drawing core namespace.
Imports Microsoft.Expression.Drawing.Core

Public Class TwoWayFileProcessDetail

End Class
