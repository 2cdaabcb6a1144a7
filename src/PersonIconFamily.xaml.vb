' Shows two images, a person icon and a status icon, each chosen from a fixed set of embedded
' image resources by a string dependency property. Setting PersonIconType or PersonStatus, from
' code or a binding, raises a shared change callback. That callback forwards to an overridable
' instance method, which maps the new string to a resource path and sets the Source of the
' matching Image element from the XAML. The two properties are independent and neither reads the
' other. A bindable click command and parameter are also stored here, but this code never invokes
' them.
Imports System.Windows
Imports System.Windows.Media.Imaging
Imports System.Windows.Controls

''' <summary>
''' Interaction logic for PersonIconFamily.xaml
''' </summary>
Partial Public Class PersonIconFamily
    Inherits UserControl

    ''' <summary>
    ''' PersonIconType Dependency Property
    ''' </summary>
    Public Shared ReadOnly PersonIconTypeProperty As DependencyProperty =
        DependencyProperty.Register("PersonIconType", GetType(String), GetType(PersonIconFamily),
            New FrameworkPropertyMetadata(String.Empty, FrameworkPropertyMetadataOptions.AffectsRender, New PropertyChangedCallback(AddressOf OnPersonIconTypePropertyChanged)))

    ''' <summary>
    ''' WPF change callbacks must be shared, so this casts the sender back to the control and
    ''' dispatches to the instance handler. The cast holds because the property is registered with
    ''' this owner type. The callback runs only when the value actually changes, so nothing fires
    ''' while it stays at the String.Empty default.
    ''' </summary>
    Private Shared Sub OnPersonIconTypePropertyChanged(o As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(o, PersonIconFamily).OnPersonIconTypePropertyChanged(e)
    End Sub

    ''' <summary>
    ''' Gets or sets the PersonIconType string value.
    ''' </summary>
    Public Property PersonIconType() As String
        Get

            ' Reading through GetValue sees values from bindings, styles and animations, which a
            ' backing field would miss.
            Return DirectCast(GetValue(PersonIconTypeProperty), String)
        End Get
        Set(ByVal value As String)

            ' Bindings and XAML set the property without calling this setter, so any reaction to a
            ' change belongs in the callback, not here.
            SetValue(PersonIconTypeProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Processes changes to the PersonIconType property.
    ''' </summary>
    Protected Overridable Sub OnPersonIconTypePropertyChanged(e As DependencyPropertyChangedEventArgs)

        ' The empty string marks "no match" and is tested after the Select.
        Dim personIconResourcePath As String = String.Empty
        Dim valueString As String = CType(e.NewValue, String)
        ' Matching is exact and case-sensitive, so "femaleadult" or "FemaleAdult " with a trailing
        ' space selects nothing. For example, "FemaleChildBig" yields
        ' "/Resources/Images/femaleChildLarge.png", and any value outside these ten cases clears
        ' the icon.
        Select Case valueString

            Case "MaleChild"
                personIconResourcePath = "/Resources/Images/male_child.png"
            Case "FemaleAdult"
                personIconResourcePath = "/Resources/Images/female.png"
            Case "FemaleChild"
                personIconResourcePath = "/Resources/Images/female_child.png"
            Case "MaleInfant"
                personIconResourcePath = "/Resources/Images/male_infant.png"
            Case "FemaleInfant"
                personIconResourcePath = "/Resources/Images/female_infant.png"
            Case "FemaleAdultBig"
                personIconResourcePath = "/Resources/Images/femaleLarge.png"
            Case "FemaleChildBig"
                personIconResourcePath = "/Resources/Images/femaleChildLarge.png"
            Case "FemaleInfantBig"
                personIconResourcePath = "/Resources/Images/femaleInfantLarge.png"
            Case "MaleChildBig"
                personIconResourcePath = "/Resources/Images/maleChildLarge.png"
            Case "MaleInfantBig"
                personIconResourcePath = "/Resources/Images/maleInfantLarge.png"
        End Select

        ' Any value not listed, including Nothing or empty, leaves the path empty and clears the
        ' icon. The assembly name in this pack path must match the assembly holding the images.
        If String.IsNullOrEmpty(personIconResourcePath) Then
            GenderIcon.Source = Nothing
        Else
            ' Each case path starts with "/", so concatenation forms
            ' ";component/Resources/Images/...", the pack form that locates a resource inside the
            ' named assembly.
            GenderIcon.Source = New BitmapImage(New Uri("/Tormevo.Clinic.View;component" & personIconResourcePath, UriKind.RelativeOrAbsolute))
        End If
    End Sub

    ''' <summary>
    ''' PersonStatus Dependency Property
    ''' </summary>
    Public Shared ReadOnly PersonStatusProperty As DependencyProperty =
        DependencyProperty.Register("PersonStatus", GetType(String), GetType(PersonIconFamily),
            New FrameworkPropertyMetadata(String.Empty, FrameworkPropertyMetadataOptions.AffectsRender, New PropertyChangedCallback(AddressOf OnPersonStatusPropertyChanged)))

    Private Shared Sub OnPersonStatusPropertyChanged(o As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(o, PersonIconFamily).OnPersonStatusPropertyChanged(e)
    End Sub

    ''' <summary>
    ''' Gets or sets the PersonStatus string value.
    ''' </summary>
    Public Property PersonStatus() As String
        Get

            Return DirectCast(GetValue(PersonStatusProperty), String)
        End Get
        Set(ByVal value As String)

            SetValue(PersonStatusProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Processes changes to the PersonStatus property.
    ''' </summary>
    Protected Overridable Sub OnPersonStatusPropertyChanged(e As DependencyPropertyChangedEventArgs)

        Dim statusIconResourcePath As String = String.Empty
        Dim valueString As String = CType(e.NewValue, String)
        ' Status codes are single letters compared exactly, so a lowercase "a" matches nothing and
        ' clears the status icon.
        Select Case valueString

            Case "A"
                statusIconResourcePath = "/Resources/Images/a.png"
            Case "T"
                statusIconResourcePath = "/Resources/Images/t.png"
            Case "E"
                statusIconResourcePath = "/Resources/Images/h.png"
            Case "W"
                statusIconResourcePath = "/Resources/Images/w.png"

        End Select

        ' An unlisted status leaves the path empty and clears the icon, as with the gender icon.
        If String.IsNullOrEmpty(statusIconResourcePath) Then
            StatusIcon.Source = Nothing
        Else
            StatusIcon.Source = New BitmapImage(New Uri("/Tormevo.Clinic.View;component" & statusIconResourcePath, UriKind.RelativeOrAbsolute))
        End If
    End Sub

    ''' <summary>
    ''' No metadata is registered, so the default is Nothing and changing the value runs no code in
    ''' this class. It exists only as a target for bindings.
    ''' </summary>
    Public Shared ClickCommandProperty As DependencyProperty _
        = DependencyProperty.Register(
            "ClickCommand",
            GetType(System.Windows.Input.ICommand),
            GetType(PersonIconFamily))

    ''' <summary>
    ''' The field name differs from the registered name "ClickCommandParameter". Bindings use the
    ''' registered name, so that string must stay identical to the wrapper property's name below.
    ''' </summary>
    Public Shared ClickCommandParamProperty As DependencyProperty _
  = DependencyProperty.Register(
      "ClickCommandParameter",
      GetType(Object),
      GetType(PersonIconFamily))

    Public Property ClickCommand() As System.Windows.Input.ICommand
        Get

            Return DirectCast(GetValue(ClickCommandProperty), System.Windows.Input.ICommand)
        End Get
        Set(ByVal value As System.Windows.Input.ICommand)
            SetValue(ClickCommandProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' The parameter is typed Object so any value can be bound and passed along with the command.
    ''' </summary>
    Public Property ClickCommandParameter() As Object
        Get

            Return GetValue(ClickCommandParamProperty)

        End Get
        Set(ByVal value As Object)
            SetValue(ClickCommandParamProperty, value)
        End Set
    End Property

End Class
