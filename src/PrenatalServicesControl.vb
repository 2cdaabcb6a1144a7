''' <summary>
''' The prenatal services section that the pregnancy history hosts. It has no fields, so the
''' section is empty.
''' </summary>
Public Class PrenatalServicesControl
    Inherits UserControl

End Class
