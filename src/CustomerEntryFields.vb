' Small WPF helpers that work independently of one another. A key binding moves keyboard focus to
' its CommandTarget, and a markup extension converts a XAML-supplied value to a chosen type. A
' type converter turns strings into TimeSpan values, and a generic class adds nothing to
' WrappedEditableGeneric.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows.Input
Imports System.Windows.Markup
Imports Tormevo.Framework

Public Class EditableDataGridItemWrapper(Of T)
    Inherits WrappedEditableGeneric(Of T)

End Class

Public Class KeyBindingSetFocus
    Inherits KeyBinding
    Public Sub New()
        Command = SetFocus 'Here i wire the command with my property 
    End Sub

    Public ReadOnly Property SetFocus() As System.Windows.Input.ICommand
        Get
            ' Each read builds a New RelayControlCommand, so every get returns a distinct
            ' instance; the constructor reads it once and stores it in Command.
            Return New RelayControlCommand(AddressOf OnSetFocus)
        End Get
    End Property

    Public Sub OnSetFocus(ByVal param As Object)
        'SetFocus To The Command Target 
        Dim MyTarget = CommandTarget
        ' With no CommandTarget set, the key press does nothing rather than passing Nothing to
        ' Keyboard.Focus.
        If MyTarget Is Nothing Then Exit Sub

        Keyboard.Focus(MyTarget)
    End Sub

End Class

Public Class CastValue
    Inherits MarkupExtension

    Private m_Value As Object
    Private m_Type As Type = GetType(String)

    Public Sub New()
    End Sub

    Public Sub New(Value As Object, Type As Type)
        Me.Value = Value
        Me.Type = Type
    End Sub

    <ConstructorArgument("Value")> _
    Public Property Value As Object
        Get
            Return m_Value
        End Get
        Set(value As Object)
            m_Value = value
        End Set
    End Property

    <ConstructorArgument("Type")> _
    Public Property Type As Object
        Get
            Return m_Type
        End Get
        Set(value As Object)
            ' Either a Type or any other object is accepted; for a non-Type value its runtime type
            ' is used, so passing 5 sets m_Type to Int32.
            If TypeOf value Is Type Then
                m_Type = DirectCast(value, Type)
            Else
                m_Type = value.GetType
            End If
        End Set
    End Property

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        ' CTypeDynamic converts at run time; with the default m_Type of String, Value comes back
        ' as a String.
        Return CTypeDynamic(Value, m_Type)
    End Function
End Class

Public Class TimeSpanConverter
    Inherits TypeConverter
    Public Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean
        Return sourceType Is GetType(String)
    End Function
    Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
        ' CanConvertFrom admits only strings; "1:30:00" parses to 1 hour 30 minutes, and text that
        ' TimeSpan.Parse rejects throws from here.
        Return TimeSpan.Parse(CStr(value))
    End Function
End Class
