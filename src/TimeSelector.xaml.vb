' TimeSelector is a WPF UserControl that describes a time range through dependency properties.
' Flags toggle the slider, headers and popup icon, and Minimum and Maximum give the bounds. Value
' holds an ITimeDuration, and SmallChange and LargeChange hold step sizes. The CLR properties only
' wrap GetValue and SetValue, so bindings, styles and code all act on the same registered values.
' When its template is applied, the control looks up two TimePicker parts and a DateRangeSlider by
' name, and it requires all three to exist.
Imports System.Windows
Imports System.Windows.Controls
Imports Tormevo.Clinic.ViewModel

<TemplatePart(Name:="Part_FromTimePicker", Type:=GetType(TimePicker))> _
<TemplatePart(Name:="Part_ToTimePicker", Type:=GetType(TimePicker))> _
<TemplatePart(Name:="Part_DateRangeSlider", Type:=GetType(DateRangeSlider))> _
Public Class TimeSelector
    Inherits UserControl

#Region "UserControls"
    ''' <summary>
    ''' These fields are set only by OnApplyTemplate and stay Nothing until the template has been
    ''' applied.
    ''' </summary>
    Private m_fromTimePicker As TimePicker
    Private m_toTimePicker As TimePicker
    Private m_dateRangeSlider As DateRangeSlider
#End Region

#Region "Property Declarations"

    Public Shared ReadOnly ShowSliderProperty As DependencyProperty = DependencyProperty.Register(
    "ShowSlider",
    GetType(Boolean),
    GetType(TimeSelector),
    New UIPropertyMetadata(False))

    Public Shared ReadOnly ShowHeadersProperty As DependencyProperty = DependencyProperty.Register(
    "ShowHeaders",
    GetType(Boolean),
    GetType(TimeSelector),
    New UIPropertyMetadata(False))

    Public Shared ReadOnly ShowPopupIconProperty As DependencyProperty = DependencyProperty.Register(
    "ShowPopupIcon",
    GetType(Boolean),
    GetType(TimeSelector),
    New UIPropertyMetadata(True))

    ''' <summary>
    ''' The default is computed once, when the shared fields are initialised, so every TimeSelector
    ''' starts with the value TimeHelper returned at that moment.
    ''' </summary>
    Public Shared ReadOnly MinimumProperty As DependencyProperty = DependencyProperty.Register(
    "Minimum",
    GetType(DateTime),
    GetType(TimeSelector),
    New UIPropertyMetadata(TimeHelper.CurrentDayMinimumTime()))

    ''' <summary>
    ''' The default starts at DateTime.Now taken at type initialisation and lasts one hour. The same
    ''' TimeDuration object is the default for every instance until Value is set.
    ''' </summary>
    Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register(
    "Value",
    GetType(ITimeDuration),
    GetType(TimeSelector),
    New UIPropertyMetadata(New TimeDuration(DateTime.Now, New TimeSpan(1, 0, 0)), AddressOf TimeSelector.OnValueChanged))

    ''' <summary>
    ''' This is registered as the changed callback for Value, but its body is empty, so a change to
    ''' Value runs no code here.
    ''' </summary>
    Public Shared Sub OnValueChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)

    End Sub

    Public Shared ReadOnly MaximumProperty As DependencyProperty = DependencyProperty.Register(
    "Maximum",
    GetType(DateTime),
    GetType(TimeSelector),
    New UIPropertyMetadata(TimeHelper.CurrentDayMaximumTime()))

    ''' <summary>
    ''' TimeSpan(days, hours, minutes, seconds) with these arguments gives one second.
    ''' </summary>
    Public Shared ReadOnly SmallChangeProperty As DependencyProperty = DependencyProperty.Register(
    "SmallChange",
    GetType(TimeSpan),
    GetType(TimeSelector),
    New UIPropertyMetadata(New TimeSpan(0, 0, 0, 1)))

    ''' <summary>
    ''' With the same argument order, this is one minute.
    ''' </summary>
    Public Shared ReadOnly LargeChangeProperty As DependencyProperty = DependencyProperty.Register(
    "LargeChange",
    GetType(TimeSpan),
    GetType(TimeSelector),
    New UIPropertyMetadata(New TimeSpan(0, 0, 1, 0)))

#End Region

#Region "Public Properties"
    Public Property ShowSlider As Boolean
        Get
            Return CBool(GetValue(TimeSelector.ShowSliderProperty))
        End Get
        Set(value As Boolean)
            SetValue(ShowSliderProperty, value)
        End Set
    End Property

    Public Property ShowHeaders As Boolean
        Get
            Return CBool(GetValue(TimeSelector.ShowHeadersProperty))
        End Get
        Set(value As Boolean)
            SetValue(TimeSelector.ShowHeadersProperty, value)
        End Set
    End Property

    Public Property ShowPopupIcon As Boolean
        Get
            Return CBool(GetValue(TimeSelector.ShowPopupIconProperty))
        End Get
        Set(value As Boolean)
            SetValue(TimeSelector.ShowPopupIconProperty, value)
        End Set
    End Property

    Public Property Minimum As DateTime
        Get
            Return CType(GetValue(TimeSelector.MinimumProperty), DateTime)
        End Get
        Set(value As DateTime)
            SetValue(TimeSelector.MinimumProperty, value)
        End Set
    End Property

    Public Property Value As ITimeDuration
        Get
            Return CType(GetValue(TimeSelector.ValueProperty), ITimeDuration)
        End Get
        Set(value As ITimeDuration)
            SetValue(TimeSelector.ValueProperty, value)
        End Set
    End Property

    Public Property Maximum As DateTime
        Get
            Return CType(GetValue(TimeSelector.MaximumProperty), DateTime)
        End Get
        Set(value As DateTime)
            SetValue(TimeSelector.MaximumProperty, value)
        End Set
    End Property

    Public Property SmallChange As TimeSpan
        Get
            Return CType(GetValue(TimeSelector.SmallChangeProperty), TimeSpan)
        End Get
        Set(value As TimeSpan)
            SetValue(TimeSelector.SmallChangeProperty, value)
        End Set
    End Property

    Public Property LargeChange As TimeSpan
        Get
            Return CType(GetValue(TimeSelector.LargeChangeProperty), TimeSpan)
        End Get
        Set(value As TimeSpan)
            SetValue(TimeSelector.LargeChangeProperty, value)
        End Set
    End Property
#End Region

    Public Overrides Sub OnApplyTemplate()
        ' FindName searches this control's applied template. TryCast yields Nothing both when a
        ' part is missing and when it has the wrong type, so the checks below catch either case.
        m_fromTimePicker = TryCast(Template.FindName("Part_FromTimePicker", Me), TimePicker)
        m_toTimePicker = TryCast(Template.FindName("Part_ToTimePicker", Me), TimePicker)
        m_dateRangeSlider = TryCast(Template.FindName("Part_DateRangeSlider", Me), DateRangeSlider)

        ' All three lookups finish before any check runs, so earlier fields may already hold parts
        ' when a later check throws.
        If m_fromTimePicker Is Nothing Then
            Throw New NullReferenceException("Part_FromTimePicker Not Found In Template")
        End If
        If m_toTimePicker Is Nothing Then
            Throw New NullReferenceException("Part_ToTimePicker Not Found In Template")
        End If
        If m_dateRangeSlider Is Nothing Then
            Throw New NullReferenceException("Part_DateRangeSlider Not Found In Template")
        End If
    End Sub
End Class
