Namespace Tormevo.Framework

    ''' <summary>
    ''' Content shown in a drop-down; owner of the drop-down controls' shared properties.
    ''' </summary>
    Public Class PopupContentControl
        Inherits ContentControl
    End Class

End Namespace
