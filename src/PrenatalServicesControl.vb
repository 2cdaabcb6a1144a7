''' <summary>
''' The prenatal services section that the pregnancy history hosts. The first commit gives it no
''' fields, so the section is empty.
''' </summary>
Public Class PrenatalServicesControl
    Inherits UserControl

End Class
