' View whose only work is loading its markup layout on construction.
Partial Public Class FamilyAssessmentContactContent
    Inherits ViewBase

#Region " Constructor "
    Public Sub New()

        Me.InitializeComponent()

    End Sub
#End Region

End Class
