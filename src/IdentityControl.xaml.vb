' Defines a form control for a person's identity details. Names, date of birth, SSN, alias, maiden
' name, gender, age and an identity document are exposed as dependency properties that callers can
' bind. A second set of Visibility properties, all defaulting to Collapsed, decides which header
' sections show. Each visibility property's change callback is a shared method that casts the
' sender to this control and forwards to an overridable instance method, which copies the new
' value onto the matching named header element. The constructor seeds those headers once, because
' callbacks only run on a change and never for the initial default.
Imports Tormevo.Clinic.ViewModel.Lookup

''' <summary>
''' Interaction logic for IdentityControl.xaml
''' </summary>
Partial Public Class IdentityFormControl

#Region "Attributes"

    ''' <summary>
    ''' The value properties are registered without metadata, so each starts at its type's default
    ''' and has no change callback; nothing in this class reacts when they change, they only carry
    ''' data for bindings.
    ''' </summary>
    Public Shared m_FirstNameProperty As DependencyProperty = DependencyProperty.Register("FirstName", GetType(String), GetType(IdentityFormControl))
    Public Shared m_MiddleInitialProperty As DependencyProperty = DependencyProperty.Register("MiddleInitial", GetType(String), GetType(IdentityFormControl))
    Public Shared m_LastNameProperty As DependencyProperty = DependencyProperty.Register("LastName", GetType(String), GetType(IdentityFormControl))
    Public Shared m_SuffixProperty As DependencyProperty = DependencyProperty.Register("Suffix", GetType(String), GetType(IdentityFormControl))
    ''' <summary>
    ''' Registered as a nullable DateTime, so an empty date is stored as Nothing and the getter's
    ''' DirectCast returns Nothing without throwing.
    ''' </summary>
    Public Shared m_DateOfBirthProperty As DependencyProperty = DependencyProperty.Register("DateOfBirth", GetType(DateTime?), GetType(IdentityFormControl))
    Public Shared m_SSNProperty As DependencyProperty = DependencyProperty.Register("SSN", GetType(String), GetType(IdentityFormControl))
    Public Shared m_AliasNameProperty As DependencyProperty = DependencyProperty.Register("AliasName", GetType(String), GetType(IdentityFormControl))
    Public Shared m_MaidenNameProperty As DependencyProperty = DependencyProperty.Register("MaidenName", GetType(String), GetType(IdentityFormControl))
    ''' <summary>
    ''' Gender uses its own enum type; with no metadata, its starting value is that enum's default
    ''' value.
    ''' </summary>
    Public Shared m_GenderProperty As DependencyProperty = DependencyProperty.Register("Gender", GetType(IdentityControlGender), GetType(IdentityFormControl))
    Public Shared m_AgeProperty As DependencyProperty = DependencyProperty.Register("Age", GetType(String), GetType(IdentityFormControl))
    ''' <summary>
    ''' Holds an IdentityDocument object; WPF type-checks assignments, so the getter's cast only
    ''' ever sees that type or Nothing.
    ''' </summary>
    Public Shared m_IdentityDocumentProperty As DependencyProperty = DependencyProperty.Register("IdentityDocument", GetType(IdentityDocument), GetType(IdentityFormControl))

    ''' <summary>
    ''' Each visibility property below starts Collapsed, sets AffectsRender so a change requests a
    ''' new render pass, and names a shared callback that keeps the matching header element in step.
    ''' </summary>
    Public Shared ReadOnly m_SuffixVisibleProperty As DependencyProperty = DependencyProperty.Register(
    "SuffixVisible", GetType(Visibility), GetType(IdentityFormControl),
    New FrameworkPropertyMetadata(Visibility.Collapsed, FrameworkPropertyMetadataOptions.AffectsRender,
                                  AddressOf OnSuffixVisibilityChanged))

    Public Shared ReadOnly m_MaidenNameVisibleProperty As DependencyProperty = DependencyProperty.Register(
    "MaidenNameVisible", GetType(Visibility), GetType(IdentityFormControl),
    New FrameworkPropertyMetadata(Visibility.Collapsed, FrameworkPropertyMetadataOptions.AffectsRender,
                                  AddressOf OnMaidenNameVisibilityChanged))

    ''' <summary>
    ''' The field is named m_AliasProperty but the registered name is AliasVisible, so markup and
    ''' bindings must use AliasVisible; the wrapper property of that name reads and writes through
    ''' this field.
    ''' </summary>
    Public Shared ReadOnly m_AliasProperty As DependencyProperty = DependencyProperty.Register(
    "AliasVisible", GetType(Visibility), GetType(IdentityFormControl),
    New FrameworkPropertyMetadata(Visibility.Collapsed, FrameworkPropertyMetadataOptions.AffectsRender,
                                  AddressOf OnAliasVisibilityChanged))

    ''' <summary>
    ''' Registered as ProofIdentificationVisible, while its callback is OnProofVisibilityChanged and
    ''' the element it drives is ProofIDHeaderControl.
    ''' </summary>
    Public Shared ReadOnly m_ProofIdentificationVisibleProperty As DependencyProperty = DependencyProperty.Register(
    "ProofIdentificationVisible", GetType(Visibility), GetType(IdentityFormControl),
    New FrameworkPropertyMetadata(Visibility.Collapsed, FrameworkPropertyMetadataOptions.AffectsRender,
                                  AddressOf OnProofVisibilityChanged))

    Public Shared ReadOnly m_SSNVisibleProperty As DependencyProperty = DependencyProperty.Register(
    "SSNVisible", GetType(Visibility), GetType(IdentityFormControl),
    New FrameworkPropertyMetadata(Visibility.Collapsed, FrameworkPropertyMetadataOptions.AffectsRender,
                                  AddressOf OnSSNVisibilityChanged))

    Public Shared ReadOnly m_DateOfBirthVisibleProperty As DependencyProperty = DependencyProperty.Register(
    "DateOfBirthVisible", GetType(Visibility), GetType(IdentityFormControl),
    New FrameworkPropertyMetadata(Visibility.Collapsed, FrameworkPropertyMetadataOptions.AffectsRender,
                                  AddressOf OnDateOfBirthVisibilityChanged))

    Public Shared ReadOnly m_GenderVisibleProperty As DependencyProperty = DependencyProperty.Register(
    "GenderVisible", GetType(Visibility), GetType(IdentityFormControl),
    New FrameworkPropertyMetadata(Visibility.Collapsed, FrameworkPropertyMetadataOptions.AffectsRender,
                                  AddressOf OnGenderVisibilityChanged))

    Public Shared ReadOnly m_AgeVisibleProperty As DependencyProperty = DependencyProperty.Register(
    "AgeVisible", GetType(Visibility), GetType(IdentityFormControl),
      New FrameworkPropertyMetadata(Visibility.Collapsed, FrameworkPropertyMetadataOptions.AffectsRender,
                                    AddressOf OnAgeVisibilityChanged))

#End Region

#Region "Properties"


    ''' <summary>
    ''' The wrapper only calls GetValue and SetValue; WPF bindings and styles go straight to the
    ''' registered property, so any logic added here would not run for them.
    ''' </summary>
    Public Property SuffixVisible() As Visibility
        Get
            ' DirectCast is enough because the property type is Visibility and WPF rejects values
            ' of any other type on SetValue.
            Return DirectCast(GetValue(m_SuffixVisibleProperty), Visibility)
        End Get
        Set(value As Visibility)
            SetValue(m_SuffixVisibleProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' WPF stores this shared method in the metadata; the cast holds because only
    ''' IdentityFormControl instances, or subclasses, own this property.
    ''' </summary>
    Private Shared Sub OnSuffixVisibilityChanged(o As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(o, IdentityFormControl).OnSuffixVisibilityChanged(e)
    End Sub

    ''' <summary>
    ''' Overridable so a subclass can react differently; an override that skips the base call leaves
    ''' the header element unchanged while the property reports the new value.
    ''' </summary>
    Protected Overridable Sub OnSuffixVisibilityChanged(e As DependencyPropertyChangedEventArgs)
        ' e.NewValue is already a Visibility, so the header simply mirrors the property. WPF calls
        ' this only when the value actually changes, e.g. Collapsed to Visible, not Collapsed to
        ' Collapsed.
        SuffixHeaderControl.Visibility = DirectCast(e.NewValue, Visibility)
    End Sub

    Public Property MaidenNameVisible() As Visibility
        Get
            Return DirectCast(GetValue(m_MaidenNameVisibleProperty), Visibility)
        End Get
        Set(value As Visibility)
            SetValue(m_MaidenNameVisibleProperty, value)
        End Set
    End Property

    Private Shared Sub OnMaidenNameVisibilityChanged(o As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(o, IdentityFormControl).OnMaidenNameVisibilityChanged(e)
    End Sub

    Protected Overridable Sub OnMaidenNameVisibilityChanged(e As DependencyPropertyChangedEventArgs)
        MaidenNameHeaderControl.Visibility = DirectCast(e.NewValue, Visibility)
    End Sub

    Public Property AliasVisible() As Visibility
        Get
            Return DirectCast(GetValue(m_AliasProperty), Visibility)
        End Get
        Set(value As Visibility)
            SetValue(m_AliasProperty, value)
        End Set
    End Property

    Private Shared Sub OnAliasVisibilityChanged(o As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(o, IdentityFormControl).OnAliasVisibilityChanged(e)
    End Sub

    Protected Overridable Sub OnAliasVisibilityChanged(e As DependencyPropertyChangedEventArgs)
        AliasHeaderControl.Visibility = DirectCast(e.NewValue, Visibility)
    End Sub

    Public Property ProofIdentificationVisible() As Visibility
        Get
            Return DirectCast(GetValue(m_ProofIdentificationVisibleProperty), Visibility)
        End Get
        Set(value As Visibility)
            SetValue(m_ProofIdentificationVisibleProperty, value)
        End Set
    End Property

    Private Shared Sub OnProofVisibilityChanged(o As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(o, IdentityFormControl).OnProofVisibilityChanged(e)
    End Sub

    Protected Overridable Sub OnProofVisibilityChanged(e As DependencyPropertyChangedEventArgs)
        ProofIDHeaderControl.Visibility = DirectCast(e.NewValue, Visibility)
    End Sub


    Public Property SSNVisible() As Visibility
        Get
            Return DirectCast(GetValue(m_SSNVisibleProperty), Visibility)
        End Get
        Set(value As Visibility)
            SetValue(m_SSNVisibleProperty, value)
        End Set
    End Property

    Private Shared Sub OnSSNVisibilityChanged(o As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(o, IdentityFormControl).OnSSNVisibilityChanged(e)
    End Sub

    Protected Overridable Sub OnSSNVisibilityChanged(e As DependencyPropertyChangedEventArgs)
        SSNHeaderControl.Visibility = DirectCast(e.NewValue, Visibility)
    End Sub


    Public Property DateOfBirthVisible() As Visibility
        Get
            Return DirectCast(GetValue(m_DateOfBirthVisibleProperty), Visibility)
        End Get
        Set(value As Visibility)
            SetValue(m_DateOfBirthVisibleProperty, value)
        End Set
    End Property

    Private Shared Sub OnDateOfBirthVisibilityChanged(o As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(o, IdentityFormControl).OnDateOfBirthVisibilityChanged(e)
    End Sub

    Protected Overridable Sub OnDateOfBirthVisibilityChanged(e As DependencyPropertyChangedEventArgs)
        DateOfBirthHeaderControl.Visibility = DirectCast(e.NewValue, Visibility)
    End Sub


    Public Property GenderVisible() As Visibility
        Get
            Return DirectCast(GetValue(m_GenderVisibleProperty), Visibility)
        End Get
        Set(value As Visibility)
            SetValue(m_GenderVisibleProperty, value)
        End Set
    End Property

    Private Shared Sub OnGenderVisibilityChanged(o As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(o, IdentityFormControl).OnGenderVisibilityChanged(e)
    End Sub

    Protected Overridable Sub OnGenderVisibilityChanged(e As DependencyPropertyChangedEventArgs)
        GenderHeaderControl.Visibility = DirectCast(e.NewValue, Visibility)
    End Sub

    Public Property AgeVisible() As Visibility
        Get
            Return DirectCast(GetValue(m_AgeVisibleProperty), Visibility)
        End Get
        Set(value As Visibility)
            SetValue(m_AgeVisibleProperty, value)
        End Set
    End Property

    Private Shared Sub OnAgeVisibilityChanged(o As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(o, IdentityFormControl).OnAgeVisibilityChanged(e)
    End Sub

    Protected Overridable Sub OnAgeVisibilityChanged(e As DependencyPropertyChangedEventArgs)
        AgeHeaderControl.Visibility = DirectCast(e.NewValue, Visibility)
    End Sub

    ''' <summary>
    ''' The name and text fields are plain string wrappers; CStr turns the stored object back into a
    ''' String for callers.
    ''' </summary>
    Public Property FirstName() As String
        Get
            Return CStr(GetValue(m_FirstNameProperty))
        End Get
        Set(value As String)
            SetValue(m_FirstNameProperty, value)
        End Set
    End Property

    Public Property MiddleInitial() As String
        Get
            Return CStr(GetValue(m_MiddleInitialProperty))
        End Get
        Set(value As String)
            SetValue(m_MiddleInitialProperty, value)
        End Set
    End Property

    Public Property LastName() As String
        Get
            Return CStr(GetValue(m_LastNameProperty))
        End Get
        Set(value As String)
            SetValue(m_LastNameProperty, value)
        End Set
    End Property

    Public Property Suffix() As String
        Get
            Return CStr(GetValue(m_SuffixProperty))
        End Get
        Set(value As String)
            SetValue(m_SuffixProperty, value)
        End Set
    End Property

    Public Property DateOfBirth() As DateTime?
        Get
            Return DirectCast(GetValue(m_DateOfBirthProperty), DateTime?)
        End Get
        Set(value As DateTime?)
            SetValue(m_DateOfBirthProperty, value)
        End Set
    End Property

    Public Property SSN() As String
        Get
            Return CStr(GetValue(m_SSNProperty))
        End Get
        Set(value As String)
            SetValue(m_SSNProperty, value)
        End Set
    End Property

    Public Property AliasName() As String
        Get
            Return CStr(GetValue(m_AliasNameProperty))
        End Get
        Set(value As String)
            SetValue(m_AliasNameProperty, value)
        End Set
    End Property

    Public Property MaidenName() As String
        Get
            Return CStr(GetValue(m_MaidenNameProperty))
        End Get
        Set(value As String)
            SetValue(m_MaidenNameProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' CType converts the boxed enum value held by the dependency property back to
    ''' IdentityControlGender.
    ''' </summary>
    Public Property Gender() As IdentityControlGender
        Get
            Return CType(GetValue(m_GenderProperty), IdentityControlGender)
        End Get
        Set(value As IdentityControlGender)
            SetValue(m_GenderProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Age is stored as a String; this control does no arithmetic on it and does not derive it from
    ''' DateOfBirth.
    ''' </summary>
    Public Property Age() As String
        Get
            Return CStr(GetValue(m_AgeProperty))
        End Get
        Set(value As String)
            SetValue(m_AgeProperty, value)
        End Set
    End Property


    Public Property IdentityDocument() As IdentityDocument
        Get
            Return CType(GetValue(m_IdentityDocumentProperty), IdentityDocument)
        End Get
        Set(value As IdentityDocument)
            SetValue(m_IdentityDocumentProperty, value)
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' InitializeComponent must run first, because it loads the markup and assigns the header
    ''' fields that the lines below and every visibility callback write to.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        'for designer view as always the requested DP values
        'are not at this point, We need to set this visibility
        'from here instead Xaml declaration where we duplicate the default values

        SuffixHeaderControl.Visibility = SuffixVisible
        ' Here each visibility property usually still holds its registered default of Collapsed,
        ' so the headers start hidden; setting GenderVisible to Visible afterward fires
        ' OnGenderVisibilityChanged and shows GenderHeaderControl.
        ProofIDHeaderControl.Visibility = ProofIdentificationVisible
        SSNHeaderControl.Visibility = SSNVisible
        DateOfBirthHeaderControl.Visibility = DateOfBirthVisible
        AliasHeaderControl.Visibility = AliasVisible
        MaidenNameHeaderControl.Visibility = MaidenNameVisible
        GenderHeaderControl.Visibility = GenderVisible
        ' Without these lines a header whose property was never changed would keep whatever
        ' Visibility the markup gave it, since no callback runs for an unchanged default.
        AgeHeaderControl.Visibility = AgeVisible

    End Sub

#End Region


End Class
