' Empty UserControl subclass that DebugWindow derives from.
Imports System.Windows
Imports System.Windows.Controls

Public Class FloatingWindowViewBase
    Inherits UserControl


End Class
