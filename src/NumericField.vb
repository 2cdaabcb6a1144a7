''' <summary>
''' A text box for a number between Minimum and Maximum: Value follows the text typed (whole
''' numbers when ValueFormat is Integer) and the text shows Value.
''' </summary>
Public Class NumericField
    Inherits TextBox

#Region "Dependency properties"
    ''' <summary>
    ''' The value is typed as Object so it can hold Nothing, a boxed Integer in Integer mode, or a
    ''' Double in any other mode.
    ''' </summary>
    Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(Object), GetType(NumericField), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf OnValueChanged))
    ''' <summary>
    ''' The default bounds span all Doubles, so any parsed number passes the range check until
    ''' Minimum and Maximum are set.
    ''' </summary>
    Public Shared ReadOnly MinimumProperty As DependencyProperty = DependencyProperty.Register("Minimum", GetType(Double), GetType(NumericField), New PropertyMetadata(Double.MinValue))
    Public Shared ReadOnly MaximumProperty As DependencyProperty = DependencyProperty.Register("Maximum", GetType(Double), GetType(NumericField), New PropertyMetadata(Double.MaxValue))
    ''' <summary>
    ''' Only the exact string "Integer" changes parsing; the default "Decimal" and any other text
    ''' allow decimals.
    ''' </summary>
    Public Shared ReadOnly ValueFormatProperty As DependencyProperty = DependencyProperty.Register("ValueFormat", GetType(String), GetType(NumericField), New PropertyMetadata("Decimal"))

    Public Property Value As Object
        Get
            Return GetValue(ValueProperty)
        End Get
        Set(value As Object)
            SetValue(ValueProperty, value)
        End Set
    End Property

    Public Property Minimum As Double
        Get
            Return CDbl(GetValue(MinimumProperty))
        End Get
        Set(value As Double)
            SetValue(MinimumProperty, value)
        End Set
    End Property

    Public Property Maximum As Double
        Get
            Return CDbl(GetValue(MaximumProperty))
        End Get
        Set(value As Double)
            SetValue(MaximumProperty, value)
        End Set
    End Property

    ''' <summary>Integer for whole numbers; anything else allows decimals.</summary>
    Public Property ValueFormat As String
        Get
            Return CStr(GetValue(ValueFormatProperty))
        End Get
        Set(value As String)
            SetValue(ValueFormatProperty, value)
        End Set
    End Property
#End Region

#Region "Methods"
    Private Shared Sub OnValueChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim field As NumericField = DirectCast(d, NumericField)
        ' Nothing shows as empty text; other values show through ToString.
        Dim shown As String = If(e.NewValue Is Nothing, "", e.NewValue.ToString())
        ' Text is written only when it differs, so a Value that just came from the typed text
        ' leaves the box alone. For example, typing "42" sets Value to 42, which shows as "42", so
        ' the text stays as typed.
        If field.Text <> shown Then field.Text = shown
    End Sub

    ''' <summary>Takes the typed text as Value when it is a number in range.</summary>
    Protected Overrides Sub OnTextChanged(e As TextChangedEventArgs)
        MyBase.OnTextChanged(e)
        Dim number As Double
        ' Text that is not a number in the current culture, or lies outside the range, leaves
        ' Value as it was. This includes empty text, so clearing the box does not clear Value.
        ' With Minimum 0 and Maximum 10, typing "11" is ignored.
        If Not Double.TryParse(Text, number) OrElse number < Minimum OrElse number > Maximum Then Return
        If ValueFormat = "Integer" Then
            ' In Integer mode a fraction is rejected: "2.5" changes nothing, while "3" stores the
            ' Integer 3.
            If number <> Math.Truncate(number) Then Return
            Value = CInt(number)
        Else
            ' Any other mode stores the parsed Double.
            Value = number
        End If
    End Sub
#End Region

End Class
