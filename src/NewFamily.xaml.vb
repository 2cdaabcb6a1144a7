Partial Public Class NewFamilyView

End Class
