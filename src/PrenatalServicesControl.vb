''' <summary>
''' The prenatal services section that the pregnancy history hosts. The views give it no fields of
''' its own: it shows what its DataContext's template gives, inheriting the host's DataContext.
''' </summary>
Public Class PrenatalServicesControl
    Inherits UserControl

End Class
