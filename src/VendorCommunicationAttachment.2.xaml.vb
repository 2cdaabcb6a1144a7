Imports System.Windows.Markup
Imports System.ComponentModel.Composition
Imports Microsoft.Practices.Prism.Regions
Imports Tormevo.Framework
Imports Microsoft.Practices.Composite.Presentation.Regions

''' <summary>
''' Declared in the root namespace; the name must stay unique in the project.
''' </summary>
Public Class VendorCommunicationAttachment

End Class
