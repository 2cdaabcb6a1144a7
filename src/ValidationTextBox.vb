Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' This class represents the custom behavior on any TextBox control
''' </summary>
Public Class ValidationTextBox
    Inherits TextBox

    ''' <summary>
    ''' dependency property used to represent the information relevant to the user with respect to the content of this control
    ''' </summary>
    Public Shared InformationToolTipProperty As DependencyProperty

    ''' <summary>
    ''' represents the information toolTip dependency property
    ''' </summary>
    Public Property InformationToolTip As String
        Get
            Return DirectCast(Me.GetValue(InformationToolTipProperty), String)
        End Get
        Set(ByVal value As String)
            Me.SetValue(InformationToolTipProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' this constructor sets the initial value of the information toolTip
    ''' </summary>
    Shared Sub New()
        ' Registered in the shared constructor, before any instance exists. The empty-string
        ' default means the getter returns an empty string rather than Nothing until a value is
        ' set.
        InformationToolTipProperty = DependencyProperty.Register("InformationToolTip", GetType(String), GetType(ValidationTextBox), New PropertyMetadata([String].Empty))
    End Sub

End Class
