Option Strict On
Option Explicit On

Imports System.Windows

''' <summary>
''' StyleSamplePage
''' </summary>
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class StyleSamplePage
    Inherits ViewBase
    Implements Markup.IComponentConnector


    Friend WithEvents StartTimePicker As Global.Tormevo.Clinic.View.TimePicker

    Friend WithEvents EndTimePicker As Global.Tormevo.Clinic.View.TimePicker

    Friend WithEvents ShowHeadersCheckBox As Global.System.Windows.Controls.CheckBox

    Friend WithEvents ShowSlidersCheckBox As Global.System.Windows.Controls.CheckBox

    Friend WithEvents ShowPopupIconCheckBox As Global.System.Windows.Controls.CheckBox

    Friend WithEvents ResizerElementBorder As Global.System.Windows.Controls.Border

    Friend WithEvents CalendarEventXControl As Global.System.Windows.Controls.Border

    Friend WithEvents ValidationPage As Global.Tormevo.Clinic.View.DataInputForm

    Friend WithEvents TestMe As Global.System.Windows.Controls.DatePicker

    Friend WithEvents DifSample As Global.Tormevo.Clinic.View.DataInputForm

    Friend WithEvents SpinnerToggle As Global.System.Windows.Controls.Primitives.ToggleButton

    Friend WithEvents FlippyToggle As Global.System.Windows.Controls.Primitives.ToggleButton

    Friend WithEvents RequiredToggle As Global.System.Windows.Controls.Primitives.ToggleButton

    Friend WithEvents Flippy6 As Global.Tormevo.Clinic.View.ContentFlipper

    Friend WithEvents NestedCommentTextBox As Global.Tormevo.Clinic.View.FixedComments

    Friend WithEvents ButtonZ As Global.System.Windows.Controls.Button

    Friend WithEvents CustomTheme1RadioButton As Global.System.Windows.Controls.RadioButton

    Friend WithEvents CustomTheme2RadioButton As Global.System.Windows.Controls.RadioButton

    Friend WithEvents Compliant508ThemeRadioButton As Global.System.Windows.Controls.RadioButton

    Friend WithEvents RightClickContextMenu As Global.System.Windows.Controls.ContextMenu

    Friend WithEvents EnableDisableSample As Global.Tormevo.Clinic.View.DataInputForm

    Friend WithEvents ReadOnlyToggle As Global.System.Windows.Controls.Primitives.ToggleButton

    Friend WithEvents FieldReadOnlyToggle As Global.System.Windows.Controls.Primitives.ToggleButton

    Friend WithEvents GroupReadOnlyToggle As Global.System.Windows.Controls.Primitives.ToggleButton

    Friend WithEvents GroupReadOnlyToggle2 As Global.System.Windows.Controls.Primitives.ToggleButton

    Friend WithEvents PageReadOnlyToggle As Global.System.Windows.Controls.Primitives.ToggleButton

    Private _contentLoaded As Boolean

    '''<summary>
    '''InitializeComponent
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Public Sub InitializeComponent() Implements Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Dim resourceLocater As System.Uri = New System.Uri("/Tormevo.Clinic.View;component/common/uiframework/views/uitestplayground/view" & _
                "s/stylesamplepage.xaml", System.UriKind.Relative)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend Function _CreateDelegate(ByVal delegateType As System.Type, ByVal handler As String) As System.Delegate
        Return System.Delegate.CreateDelegate(delegateType, Me, handler)
    End Function

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"), _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"), _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")> _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.StartTimePicker = CType(target, Global.Tormevo.Clinic.View.TimePicker)
            Return
        End If
        If (connectionId = 2) Then
            Me.EndTimePicker = CType(target, Global.Tormevo.Clinic.View.TimePicker)
            Return
        End If
        If (connectionId = 3) Then
            Me.ShowHeadersCheckBox = CType(target, Global.System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 4) Then
            Me.ShowSlidersCheckBox = CType(target, Global.System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 5) Then
            Me.ShowPopupIconCheckBox = CType(target, Global.System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 6) Then
            Me.ResizerElementBorder = CType(target, Global.System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 7) Then
            Me.CalendarEventXControl = CType(target, Global.System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 8) Then
            Me.ValidationPage = CType(target, Global.Tormevo.Clinic.View.DataInputForm)
            Return
        End If
        If (connectionId = 9) Then
            Me.TestMe = CType(target, Global.System.Windows.Controls.DatePicker)
            Return
        End If
        If (connectionId = 10) Then
            Me.DifSample = CType(target, Global.Tormevo.Clinic.View.DataInputForm)
            Return
        End If
        If (connectionId = 11) Then
            Me.SpinnerToggle = CType(target, Global.System.Windows.Controls.Primitives.ToggleButton)
            Return
        End If
        If (connectionId = 12) Then
            Me.FlippyToggle = CType(target, Global.System.Windows.Controls.Primitives.ToggleButton)
            Return
        End If
        If (connectionId = 13) Then
            Me.RequiredToggle = CType(target, Global.System.Windows.Controls.Primitives.ToggleButton)
            Return
        End If
        If (connectionId = 14) Then
            Me.Flippy6 = CType(target, Global.Tormevo.Clinic.View.ContentFlipper)
            Return
        End If
        If (connectionId = 15) Then
            Me.NestedCommentTextBox = CType(target, Global.Tormevo.Clinic.View.FixedComments)
            Return
        End If
        If (connectionId = 16) Then
            Me.ButtonZ = CType(target, Global.System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 17) Then
            Me.CustomTheme1RadioButton = CType(target, Global.System.Windows.Controls.RadioButton)
            AddHandler Me.CustomTheme1RadioButton.Checked, New Global.System.Windows.RoutedEventHandler(AddressOf Me.CustomTheme1RadioButton_Checked)
            Return
        End If
        If (connectionId = 18) Then
            Me.CustomTheme2RadioButton = CType(target, Global.System.Windows.Controls.RadioButton)
            AddHandler Me.CustomTheme2RadioButton.Checked, New Global.System.Windows.RoutedEventHandler(AddressOf Me.CustomTheme2RadioButton_Checked)
            Return
        End If
        If (connectionId = 19) Then
            Me.Compliant508ThemeRadioButton = CType(target, Global.System.Windows.Controls.RadioButton)
            AddHandler Me.Compliant508ThemeRadioButton.Checked, New Global.System.Windows.RoutedEventHandler(AddressOf Me.Compliant508ThemeRadioButton_Checked)
            Return
        End If
        If (connectionId = 20) Then
            Me.RightClickContextMenu = CType(target, Global.System.Windows.Controls.ContextMenu)
            Return
        End If
        If (connectionId = 21) Then
            Me.EnableDisableSample = CType(target, Global.Tormevo.Clinic.View.DataInputForm)
            Return
        End If
        If (connectionId = 22) Then
            Me.ReadOnlyToggle = CType(target, Global.System.Windows.Controls.Primitives.ToggleButton)
            Return
        End If
        If (connectionId = 23) Then
            Me.FieldReadOnlyToggle = CType(target, Global.System.Windows.Controls.Primitives.ToggleButton)
            Return
        End If
        If (connectionId = 24) Then
            Me.GroupReadOnlyToggle = CType(target, Global.System.Windows.Controls.Primitives.ToggleButton)
            Return
        End If
        If (connectionId = 25) Then
            Me.GroupReadOnlyToggle2 = CType(target, Global.System.Windows.Controls.Primitives.ToggleButton)
            Return
        End If
        If (connectionId = 26) Then
            Me.PageReadOnlyToggle = CType(target, Global.System.Windows.Controls.Primitives.ToggleButton)
            Return
        End If
        Me._contentLoaded = True
    End Sub
End Class
