' Code-behind for a WPF user control whose constructor builds its XAML-defined visual tree, with a
' second, memberless class declared in the same file.
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.ComponentModel.Composition
Imports Microsoft.Practices.Prism.Regions
Imports Tormevo.Framework
Imports Microsoft.Practices.Composite.Presentation.Regions

Partial Public Class VendorCommunicationAttachmentView
    Inherits UserControl

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

End Class

Public Class VendorCommunicationAttachment

End Class
