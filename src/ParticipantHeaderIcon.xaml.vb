' Shows a person's header icons by turning string and Boolean dependency properties into image
' sources and tooltip texts on named parts of the control template. Each property's shared change
' callback forwards to an overridable instance handler. The handler maps the new value to a
' resource image path, stores a pack URI (and, for status and food issuance, a tooltip string) in
' a field, and updates the matching image at once if the template has already been applied.
' OnApplyTemplate resolves the parts, throws if required ones are absent, and replays the stored
' URIs and tooltips so values set before the template existed still appear. Last, it places a
' details object inside a callout control and attaches that callout to this control.
Option Strict On

Imports System.ComponentModel
Imports System.Diagnostics.CodeAnalysis
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Imaging

''' <summary>
''' This is a UserControl whose purpose is to display the current header icon for a given person.
''' </summary>
<TemplatePart(Name:="Part_GenderIcon", Type:=GetType(Image))>
<TemplatePart(Name:="Part_Border", Type:=GetType(Border))>
<TemplatePart(Name:="Part_StatusIcon", Type:=GetType(Image))>
<TemplatePart(Name:="Part_FosterCategoryIcon", Type:=GetType(Image))>
<TemplatePart(Name:="Part_NameLabel", Type:=GetType(Label))>
<TemplatePart(Name:="Part_RiskIcon", Type:=GetType(Image))>
<TemplatePart(Name:="Part_DirtyIndicatorIcon", Type:=GetType(Image))>
<TemplatePart(Name:="Part_FirstMonthFoodIssuanceStatusIcon", Type:=GetType(Image))>
<TemplatePart(Name:="Part_SecondMonthFoodIssuanceStatusIcon", Type:=GetType(Image))>
<TemplatePart(Name:="Part_ThirdMonthFoodIssuanceStatusIcon", Type:=GetType(Image))>
Public Class ParticipantHeaderIcon
	Inherits UserControl

	''' <summary>
	''' Template part references start as Nothing and are filled only by OnApplyTemplate. Every
	''' handler checks its part for Nothing before using it, so values that arrive earlier survive
	''' only in the URI and tooltip fields until the template is applied.
	''' </summary>
	Private m_GenderIcon As Image = Nothing
	''' <summary>
	''' Each URI field caches the last mapped image for one icon. Nothing means no recognized value,
	''' which OnApplyTemplate shows as an empty BitmapImage.
	''' </summary>
	Private m_GenderTypeUri As Uri
	Private m_StatusUri As Uri
	Private m_DirtyIndicatorUri as Uri
	Private m_FosterCategoryUri As Uri
	Private m_RiskUri As Uri
	''' <summary>
	''' Tooltip text for the status icon. The status handler writes it and OnApplyTemplate reapplies
	''' it together with m_StatusUri.
	''' </summary>
	Private m_ToolTip as String = Nothing
	Private m_StatusIcon As Image = Nothing
	Private m_DirtyIndicatorIcon As Image = Nothing
	Private m_FosterCategoryIcon As Image = Nothing
	Private m_RiskIcon As Image = Nothing
	Private m_NameLabel As Label = Nothing
	''' <summary>
	''' Both objects are created once with the control and kept for its lifetime. OnApplyTemplate
	''' sets the details as the callout's content each time it runs.
	''' </summary>
	Private m_ParticipantDetails As New ParticipantHeaderDetails
	Private m_CalloutControl As New CalloutContentControl
	Private m_FirstMonthFoodIssuanceStatusIcon As Image = Nothing
	Private m_SecondMonthFoodIssuanceStatusIcon As Image = Nothing
	Private m_ThirdMonthFoodIssuanceStatusIcon As Image = Nothing
	''' <summary>
	''' Per-month URI and tooltip pairs, filled by the three food issuance handlers and replayed as
	''' pairs by OnApplyTemplate.
	''' </summary>
	Private m_FirstMonthFoodIssuanceStatusIconUri as Uri
	Private m_SecondMonthFoodIssuanceStatusIconUri as Uri
	Private m_ThirdMonthFoodIssuanceStatusIconUri as Uri
	Private m_FirstMonthFoodIssuanceStatusIconToolTip as String
	Private m_SecondMonthFoodIssuanceStatusIconToolTip as String
	Private m_ThirdMonthFoodIssuanceStatusIconToolTip as String

	''' <summary>
	''' Dependency property to hold the M or F value for a person
	''' this value is used in both setting the gender icon AND
	''' determines what kind of shade the panel is tinged
	''' </summary>
	Public Shared ReadOnly PersonIconTypeProperty As DependencyProperty = _
		DependencyProperty.Register("PersonIconType", GetType(String), GetType(ParticipantHeaderIcon), _
			New FrameworkPropertyMetadata(String.Empty, FrameworkPropertyMetadataOptions.AffectsRender, _
				AddressOf OnPersonIconTypePropertyChanged))

	''' <summary>
	''' The registered default is String.Empty, and a default value doesn't raise the change
	''' callback, so m_GenderTypeUri stays Nothing until a value is actually set.
	''' </summary>
	Public Property PersonIconType As String
		Get
			Return CStr(GetValue(PersonIconTypeProperty))
		End Get
		Set(value As String)
			SetValue(PersonIconTypeProperty, value)
		End Set
	End Property

	''' <summary>
	''' Shared entry point required by the property metadata. The property is registered on this
	''' type, so the cast yields this control or a subclass, and the work moves to the overridable
	''' instance handler.
	''' </summary>
	Private Shared Sub OnPersonIconTypePropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
		CType(o, ParticipantHeaderIcon).OnPersonIconTypePropertyChanged(e)
	End Sub

	''' <summary>
	''' Only the five listed person types map to image files. Any other value, including empty or
	''' Nothing, leaves ImagePath Nothing and clears the stored URI.
	''' </summary>
	<SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
	Protected Overridable Sub OnPersonIconTypePropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)
		Dim ImagePath As String = Nothing

		Select Case CStr(e.NewValue)
		Case "MaleChild"
			ImagePath = "/Resources/Images/male_child.png"
		Case "FemaleAdult"
			ImagePath = "/Resources/Images/female.png"
		Case "FemaleChild"
			ImagePath = "/Resources/Images/female_child.png"
		Case "MaleInfant"
			ImagePath = "/Resources/Images/male_infant.png"
		Case "FemaleInfant"
			ImagePath = "/Resources/Images/female_infant.png"
		End Select

		If ImagePath IsNot Nothing Then
			' Builds a pack reference into this assembly's resources, so renaming the assembly
			' or moving the image breaks the icon. For example, "FemaleChild" gives
			' "/Tormevo.Clinic.View;component/Resources/Images/female_child.png".
			m_GenderTypeUri = New Uri("/Tormevo.Clinic.View;component" + ImagePath, UriKind.RelativeOrAbsolute)
			' Before the template is applied the image part is Nothing, so only the URI is kept
			' here and OnApplyTemplate loads it later.
			If m_GenderIcon IsNot Nothing Then
				m_GenderIcon.Source = New BitmapImage(m_GenderTypeUri)
			End If
		Else
			' With no match the URI is cleared, so a later OnApplyTemplate shows an empty image
			' for the gender icon.
			m_GenderTypeUri = Nothing
		End If
	End Sub

	''' <summary>
	''' Dependency property to hold the status value (A/X/I/D/T/W/DQ) for a person
	''' </summary>
	Public Shared ReadOnly PersonStatusProperty As DependencyProperty = _
		DependencyProperty.Register("PersonStatus", GetType(String), GetType(ParticipantHeaderIcon), _
			New FrameworkPropertyMetadata(String.Empty, FrameworkPropertyMetadataOptions.AffectsRender, _
				AddressOf OnPersonStatusPropertyChanged))

	''' <summary>
	''' Besides driving the status icon, this value is read directly by the three food issuance
	''' handlers to choose their fallback icon.
	''' </summary>
	Public Property PersonStatus As String
		Get
			Return CStr(GetValue(PersonStatusProperty))
		End Get
		Set(value As String)
			SetValue(PersonStatusProperty, value)
		End Set
	End Property

	Private Shared Sub OnPersonStatusPropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
		CType(o, ParticipantHeaderIcon).OnPersonStatusPropertyChanged(e)
	End Sub

	''' <summary>
	''' Maps one- or two-letter status codes to an image and tooltip. For example, "DQ" gives x.png
	''' with "Disqualified due to sanctions", while "X" gives e.png with "Certification Expired".
	''' </summary>
	<SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
	Protected Overridable Sub OnPersonStatusPropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)
		Dim ImagePath As String = Nothing
		' The tooltip is reset before matching so an unrecognized code leaves no text from the
		' previous status in m_ToolTip.
		m_ToolTip = Nothing
		Select Case CStr(e.NewValue)
			Case "A"
				ImagePath = "/Resources/Images/a.png"
				m_ToolTip = "Active Participant"
			Case "T"
				ImagePath = "/Resources/Images/t.png"
				m_ToolTip = "Terminated Participant"
			Case "X"
				ImagePath = "/Resources/Images/e.png"
				m_ToolTip = "Certification Expired"
			Case "I"
				ImagePath = "/Resources/Images/i.png"
				m_ToolTip = "Application Ineligible"
			Case "D"
				ImagePath = "/Resources/Images/d.png"
				m_ToolTip = "Participant Deceased"
			Case "W"
				ImagePath = "/Resources/Images/w.png"
				m_ToolTip = "Waiting List"
			Case "DQ"
				ImagePath = "/Resources/Images/x.png"
				m_ToolTip = "Disqualified due to sanctions"
		End Select
		If ImagePath IsNot Nothing Then
			m_StatusUri = New Uri("/Tormevo.Clinic.View;component" + ImagePath, UriKind.RelativeOrAbsolute)
			If m_StatusIcon IsNot Nothing Then
				m_StatusIcon.Source = New BitmapImage(m_StatusUri)
				' The text is stored through the AdvancedToolTip.TextProperty attached property on
				' the image, alongside the new source.
				m_StatusIcon.SetValue(AdvancedToolTip.TextProperty, m_ToolTip)
			End If
		Else
			' An unrecognized code clears the URI, and OnApplyTemplate then shows an empty status
			' image without setting a tooltip.
			m_StatusUri = Nothing
		End If
	End Sub

	''' <summary>
	''' Dependency property to hold the foster care category value (F/null) for a person
	''' </summary>
	Public Shared ReadOnly PersonFosterCategoryProperty As DependencyProperty = _
		DependencyProperty.Register("PersonFosterCategory", GetType(String), GetType(ParticipantHeaderIcon), _
			New FrameworkPropertyMetadata(String.Empty, FrameworkPropertyMetadataOptions.AffectsRender, _
				AddressOf OnPersonFosterCategoryPropertyChanged))

	Public Property PersonFosterCategory As String
		Get
			Return CStr(GetValue(PersonFosterCategoryProperty))
		End Get
		Set(value As String)
			SetValue(PersonFosterCategoryProperty, value)
		End Set
	End Property

	Private Shared Sub OnPersonFosterCategoryPropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
		CType(o, ParticipantHeaderIcon).OnPersonFosterCategoryPropertyChanged(e)
	End Sub

	''' <summary>
	''' Only "F" yields an icon. Any other value, empty included, clears the stored URI so
	''' OnApplyTemplate shows nothing for the foster icon.
	''' </summary>
	<SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
	Protected Overridable Sub OnPersonFosterCategoryPropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)
		Dim ImagePath As String = Nothing

		Select Case CStr(e.NewValue)
			Case "F"
				ImagePath = "/Resources/Images/F.png"
		End Select

		If ImagePath IsNot Nothing Then
			m_FosterCategoryUri = New Uri("/Tormevo.Clinic.View;component" + ImagePath, UriKind.RelativeOrAbsolute)
			If m_FosterCategoryIcon IsNot Nothing Then
				m_FosterCategoryIcon.Source = New BitmapImage(m_FosterCategoryUri)
			End If
		Else
			m_FosterCategoryUri = Nothing
		End If
	End Sub

	''' <summary>
	''' Dependency property to hold the risk category value (T/null) for a person
	''' </summary>
	Public Shared ReadOnly PersonRiskCategoryProperty As DependencyProperty = _
		 DependencyProperty.Register("PersonRiskCategory", GetType(String), GetType(ParticipantHeaderIcon), _
			 New FrameworkPropertyMetadata(String.Empty, FrameworkPropertyMetadataOptions.AffectsRender, _
				 AddressOf OnPersonRiskCategoryPropertyChanged))

	Public Property PersonRiskCategory As String
		Get
			Return CStr(GetValue(PersonRiskCategoryProperty))
		End Get
		Set(value As String)
			SetValue(PersonRiskCategoryProperty, value)
		End Set
	End Property

	Private Shared Sub OnPersonRiskCategoryPropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
		CType(o, ParticipantHeaderIcon).OnPersonRiskCategoryPropertyChanged(e)
	End Sub

	''' <summary>
	''' Only "T" maps to the high-risk image. Other values clear m_RiskUri the same way the foster
	''' handler does.
	''' </summary>
	<SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
	Protected Overridable Sub OnPersonRiskCategoryPropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)
		Dim ImagePath As String = Nothing

		Select Case CStr(e.NewValue)
			Case "T"
				ImagePath = "/Resources/Images/HighRisk.png"
		End Select

		If ImagePath IsNot Nothing Then
			m_RiskUri = New Uri("/Tormevo.Clinic.View;component" + ImagePath, UriKind.RelativeOrAbsolute)
			If m_RiskIcon IsNot Nothing Then
				m_RiskIcon.Source = New BitmapImage(m_RiskUri)
			End If
		Else
			m_RiskUri = Nothing
		End If
	End Sub

	''' <summary>
	''' Dependency property to determine whether the current page is dirty or not
	''' </summary>
	Public Shared ReadOnly CurrentPageIsDirtyProperty As DependencyProperty = _
	 DependencyProperty.Register("CurrentPageIsDirty", GetType(Boolean), GetType(ParticipantHeaderIcon), _
	  New FrameworkPropertyMetadata(False, FrameworkPropertyMetadataOptions.AffectsRender, _
	   AddressOf OnCurrentPageIsDirtyPropertyChanged))

	''' <summary>
	''' Boolean with default False. Because the callback fires only on a real change, the first True
	''' shows the indicator and a later False clears it.
	''' </summary>
	Public Property CurrentPageIsDirty As Boolean
		Get
			Return CBool(GetValue(CurrentPageIsDirtyProperty))
		End Get
		Set(value As Boolean)
			SetValue(CurrentPageIsDirtyProperty, value)
		End Set
	End Property

	Private Shared Sub OnCurrentPageIsDirtyPropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
		CType(o, ParticipantHeaderIcon).OnCurrentPageIsDirtyPropertyChanged(e)
	End Sub

	''' <summary>
	''' The image path is set only when the new value is True and differs from the old one. For
	''' example, False to True loads the small dirty indicator image, while True to False goes to
	''' the Else branch.
	''' </summary>
	<SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
	Protected Overridable Sub OnCurrentPageIsDirtyPropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)
		Dim ImagePath As String = Nothing

		If CBool(e.NewValue) AndAlso (CBool(e.NewValue) <> CBool(e.OldValue)) Then
			ImagePath = "/Resources/Images/DirtyIndicator_small.png"
		End If

		If ImagePath IsNot Nothing Then
			m_DirtyIndicatorUri = New Uri("/Tormevo.Clinic.View;component" + ImagePath, UriKind.RelativeOrAbsolute)

			' If the icon already exists, set it to the image we just created and set its visibility to true
			If m_DirtyIndicatorIcon IsNot Nothing Then

				m_DirtyIndicatorIcon.Source = New BitmapImage(m_DirtyIndicatorUri)
				' Hiding is done by the Else branch swapping in an empty BitmapImage, not by
				' changing Visibility back.
				m_DirtyIndicatorIcon.Visibility = Visibility.Visible
			End If
		Else
			m_DirtyIndicatorUri = Nothing
			' Also runs when the part has not been resolved yet; OnApplyTemplate clears it then.
			If m_DirtyIndicatorIcon IsNot Nothing Then
				m_DirtyIndicatorIcon.Source = New BitmapImage()
			End If
		End If
	End Sub

	''' <summary>
	''' Dependency property to hold the FirstMonthFoodIssuanceStatus (Available/Issued) of a person
	''' </summary>
	Public Shared ReadOnly FirstMonthFoodIssuanceStatusProperty As DependencyProperty = _
	 DependencyProperty.Register("FirstMonthFoodIssuanceStatus", GetType(String), GetType(ParticipantHeaderIcon), _
	  New FrameworkPropertyMetadata(String.Empty, FrameworkPropertyMetadataOptions.AffectsRender, _
	   AddressOf OnFirstMonthFoodIssuanceStatusPropertyChanged))

	''' <summary>
	''' Each month's status is free text matched against exact strings such as "Issued" or
	''' "Signature Pending".
	''' </summary>
	Public Property FirstMonthFoodIssuanceStatus As String
		Get
			Return CStr(GetValue(FirstMonthFoodIssuanceStatusProperty))
		End Get
		Set(value As String)
			SetValue(FirstMonthFoodIssuanceStatusProperty, value)
		End Set
	End Property

	Private Shared Sub OnFirstMonthFoodIssuanceStatusPropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
		CType(o, ParticipantHeaderIcon).OnFirstMonthFoodIssuanceStatusPropertyChanged(e)
	End Sub

	''' <summary>
	''' Blue means Issued, green means Available, and red covers every other recognized state. For
	''' empty or unrecognized text, Case Else reads PersonStatus at this moment: with "A" it shows
	''' red with "Unknown", otherwise no icon. PersonStatus therefore has to be set before the food
	''' statuses for that fallback to match the person.
	''' </summary>
	<SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
	Protected Overridable Sub OnFirstMonthFoodIssuanceStatusPropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)
		Dim ImagePath As String = Nothing
		m_FirstMonthFoodIssuanceStatusIconToolTip = Nothing
		Select Case CStr(e.NewValue)
			Case "Issued"
				ImagePath = "/Resources/Images/BlueCircleSmall.png"
				m_FirstMonthFoodIssuanceStatusIconToolTip = "Issued"
			Case "Available"
				ImagePath = "/Resources/Images/GreenCircleSmall.png"
				' The first month's Available tooltip reads "Available for Issuance", while the
				' second and third months use "Available".
				m_FirstMonthFoodIssuanceStatusIconToolTip = "Available for Issuance"
			Case "Signature Pending"
				ImagePath = "/Resources/Images/RedCircleSmall.png"
				m_FirstMonthFoodIssuanceStatusIconToolTip = "Signature pending"
			Case "Not Certified"
				ImagePath = "/Resources/Images/RedCircleSmall.png"
				m_FirstMonthFoodIssuanceStatusIconToolTip = "Not Certified"
			Case "Not Eligible"
				ImagePath = "/Resources/Images/RedCircleSmall.png"
				m_FirstMonthFoodIssuanceStatusIconToolTip = "Not Eligible"
			Case "Unknown"
				ImagePath = "/Resources/Images/RedCircleSmall.png"
				m_FirstMonthFoodIssuanceStatusIconToolTip = "Unknown"
			Case Else
				' This handler doesn't observe PersonStatus, so changing it afterwards doesn't
				' recompute this icon until the food status itself changes.
				If PersonStatus = "A" Then
					ImagePath = "/Resources/Images/RedCircleSmall.png"
					m_FirstMonthFoodIssuanceStatusIconToolTip = "Unknown"
				End If
		End Select
		' A value that matched nothing, with a status other than "A", clears the URI, and
		' OnApplyTemplate then shows an empty image.
		If ImagePath IsNot Nothing Then
			m_FirstMonthFoodIssuanceStatusIconUri = New Uri("/Tormevo.Clinic.View;component" + ImagePath, UriKind.RelativeOrAbsolute)
			If m_FirstMonthFoodIssuanceStatusIcon IsNot Nothing Then
				m_FirstMonthFoodIssuanceStatusIcon.Source = New BitmapImage(m_FirstMonthFoodIssuanceStatusIconUri)
				m_FirstMonthFoodIssuanceStatusIcon.SetValue(AdvancedToolTip.TextProperty, m_FirstMonthFoodIssuanceStatusIconToolTip)
			End If
		Else
			m_FirstMonthFoodIssuanceStatusIconUri = Nothing
		End If
	End Sub

	''' <summary>
	''' Dependency property to hold the second food issuance status (Available/Issued/Signature Pending) of a person
	''' </summary>
	Public Shared ReadOnly SecondMonthFoodIssuanceStatusProperty As DependencyProperty = _
	 DependencyProperty.Register("SecondMonthFoodIssuanceStatus", GetType(String), GetType(ParticipantHeaderIcon), _
	  New FrameworkPropertyMetadata(String.Empty, FrameworkPropertyMetadataOptions.AffectsRender, _
	   AddressOf OnSecondMonthFoodIssuanceStatusPropertyChanged))

	Public Property SecondMonthFoodIssuanceStatus As String
		Get
			Return CStr(GetValue(SecondMonthFoodIssuanceStatusProperty))
		End Get
		Set(value As String)
			SetValue(SecondMonthFoodIssuanceStatusProperty, value)
		End Set
	End Property

	Private Shared Sub OnSecondMonthFoodIssuanceStatusPropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
		CType(o, ParticipantHeaderIcon).OnSecondMonthFoodIssuanceStatusPropertyChanged(e)
	End Sub

	''' <summary>
	''' Same mapping as the first month, except that an explicit "Unknown" shows the red icon only
	''' when PersonStatus is "A". With any other status, "Unknown" yields no icon and clears the
	''' URI.
	''' </summary>
	<SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
	Protected Overridable Sub OnSecondMonthFoodIssuanceStatusPropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)
		Dim ImagePath As String = Nothing
		m_SecondMonthFoodIssuanceStatusIconToolTip = Nothing
		Select Case CStr(e.NewValue)
			Case "Issued"
				ImagePath = "/Resources/Images/BlueCircleSmall.png"
				m_SecondMonthFoodIssuanceStatusIconToolTip = "Issued"
			Case "Available"
				ImagePath = "/Resources/Images/GreenCircleSmall.png"
				m_SecondMonthFoodIssuanceStatusIconToolTip = "Available"
			Case "Signature Pending"
				ImagePath = "/Resources/Images/RedCircleSmall.png"
				m_SecondMonthFoodIssuanceStatusIconToolTip = "Signature pending"
			Case "Not Certified"
				ImagePath = "/Resources/Images/RedCircleSmall.png"
				m_SecondMonthFoodIssuanceStatusIconToolTip = "Not Certified"
			Case "Not Eligible"
				ImagePath = "/Resources/Images/RedCircleSmall.png"
				m_SecondMonthFoodIssuanceStatusIconToolTip = "Not Eligible"
			Case "Unknown"
				' Reads PersonStatus at call time, so the order in which the two properties are
				' set decides the outcome.
				If PersonStatus = "A" Then
					ImagePath = "/Resources/Images/RedCircleSmall.png"
					m_SecondMonthFoodIssuanceStatusIconToolTip = "Unknown"
				End If
			Case Else
				If PersonStatus = "A" Then
					ImagePath = "/Resources/Images/RedCircleSmall.png"
					m_SecondMonthFoodIssuanceStatusIconToolTip = "Unknown"
				End If
		End Select
		If ImagePath IsNot Nothing Then
			m_SecondMonthFoodIssuanceStatusIconUri = New Uri("/Tormevo.Clinic.View;component" + ImagePath, UriKind.RelativeOrAbsolute)
			If m_SecondMonthFoodIssuanceStatusIcon IsNot Nothing Then
				m_SecondMonthFoodIssuanceStatusIcon.Source = New BitmapImage(m_SecondMonthFoodIssuanceStatusIconUri)
				m_SecondMonthFoodIssuanceStatusIcon.SetValue(AdvancedToolTip.TextProperty, m_SecondMonthFoodIssuanceStatusIconToolTip)
			End If
		Else
			m_SecondMonthFoodIssuanceStatusIconUri = Nothing
		End If
	End Sub

	''' <summary>
	''' Dependency property to hold the third food issuance status (Available/Issued/Signature Pending) of a person
	''' </summary>
	Public Shared ReadOnly ThirdMonthFoodIssuanceStatusProperty As DependencyProperty = _
	 DependencyProperty.Register("ThirdMonthFoodIssuanceStatus", GetType(String), GetType(ParticipantHeaderIcon), _
	  New FrameworkPropertyMetadata(String.Empty, FrameworkPropertyMetadataOptions.AffectsRender, _
	   AddressOf OnThirdMonthFoodIssuanceStatusPropertyChanged))

	Public Property ThirdMonthFoodIssuanceStatus As String
		Get
			Return CStr(GetValue(ThirdMonthFoodIssuanceStatusProperty))
		End Get
		Set(value As String)
			SetValue(ThirdMonthFoodIssuanceStatusProperty, value)
		End Set
	End Property

	Private Shared Sub OnThirdMonthFoodIssuanceStatusPropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
		CType(o, ParticipantHeaderIcon).OnThirdMonthFoodIssuanceStatusPropertyChanged(e)
	End Sub

	''' <summary>
	''' Same mapping as the first month. An explicit "Unknown" always shows red, and only empty or
	''' unrecognized values depend on PersonStatus being "A".
	''' </summary>
	<SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
	Protected Overridable Sub OnThirdMonthFoodIssuanceStatusPropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)
		Dim ImagePath As String = Nothing
		m_ThirdMonthFoodIssuanceStatusIconToolTip = Nothing
		Select Case CStr(e.NewValue)
			Case "Issued"
				ImagePath = "/Resources/Images/BlueCircleSmall.png"
				m_ThirdMonthFoodIssuanceStatusIconToolTip = "Issued"
			Case "Available"
				ImagePath = "/Resources/Images/GreenCircleSmall.png"
				m_ThirdMonthFoodIssuanceStatusIconToolTip = "Available"
			Case "Signature Pending"
				ImagePath = "/Resources/Images/RedCircleSmall.png"
				m_ThirdMonthFoodIssuanceStatusIconToolTip = "Signature pending"
			Case "Not Certified"
				ImagePath = "/Resources/Images/RedCircleSmall.png"
				m_ThirdMonthFoodIssuanceStatusIconToolTip = "Not Certified"
			Case "Not Eligible"
				ImagePath = "/Resources/Images/RedCircleSmall.png"
				m_ThirdMonthFoodIssuanceStatusIconToolTip = "Not Eligible"
			Case "Unknown"
				ImagePath = "/Resources/Images/RedCircleSmall.png"
				m_ThirdMonthFoodIssuanceStatusIconToolTip = "Unknown"
			Case Else
				If PersonStatus = "A" Then
					ImagePath = "/Resources/Images/RedCircleSmall.png"
					m_ThirdMonthFoodIssuanceStatusIconToolTip = "Unknown"
				End If
		End Select
		If ImagePath IsNot Nothing Then
			m_ThirdMonthFoodIssuanceStatusIconUri = New Uri("/Tormevo.Clinic.View;component" + ImagePath, UriKind.RelativeOrAbsolute)
			If m_ThirdMonthFoodIssuanceStatusIcon IsNot Nothing Then
				m_ThirdMonthFoodIssuanceStatusIcon.Source = New BitmapImage(m_ThirdMonthFoodIssuanceStatusIconUri)
				m_ThirdMonthFoodIssuanceStatusIcon.SetValue(AdvancedToolTip.TextProperty, m_ThirdMonthFoodIssuanceStatusIconToolTip)
			End If
		Else
			m_ThirdMonthFoodIssuanceStatusIconUri = Nothing
		End If
	End Sub


	''' <summary>
	''' WPF calls this whenever the template is applied, possibly more than once. Each call
	''' re-resolves every part, so the replay below restores each icon whose value was stored
	''' earlier.
	''' </summary>
	<SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
	Public Overrides Sub OnApplyTemplate()
		MyBase.OnApplyTemplate()

		m_GenderIcon = TryCast(GetTemplateChild("Part_GenderIcon"), Image)
		m_StatusIcon = TryCast(GetTemplateChild("Part_StatusIcon"), Image)
		m_FosterCategoryIcon = TryCast(GetTemplateChild("Part_FosterCategoryIcon"), Image)
		m_RiskIcon = TryCast(GetTemplateChild("Part_RiskIcon"), Image)
		m_NameLabel = TryCast(GetTemplateChild("Part_NameLabel"), Label)
		m_DirtyIndicatorIcon = TryCast(GetTemplateChild("Part_DirtyIndicatorIcon"), Image)
		m_FirstMonthFoodIssuanceStatusIcon = TryCast(GetTemplateChild("Part_FirstMonthFoodIssuanceStatusIcon"), Image)
		m_SecondMonthFoodIssuanceStatusIcon = TryCast(GetTemplateChild("Part_SecondMonthFoodIssuanceStatusIcon"), Image)
		m_ThirdMonthFoodIssuanceStatusIcon = TryCast(GetTemplateChild("Part_ThirdMonthFoodIssuanceStatusIcon"), Image)
		' The Or operators don't short-circuit, so every listed reference is tested. Any missing
		' gender, status, foster, risk, food issuance or name label part raises a plain Exception
		' before any image is touched.
		If m_GenderIcon Is Nothing Or m_StatusIcon Is Nothing Or m_FosterCategoryIcon Is Nothing Or m_RiskIcon Is Nothing _
		 Or m_FirstMonthFoodIssuanceStatusIcon Is Nothing Or m_SecondMonthFoodIssuanceStatusIcon Is Nothing Or m_ThirdMonthFoodIssuanceStatusIcon Is Nothing _
		 Or m_NameLabel Is Nothing Then
			Throw New Exception("Template for ParticipantHeaderIcon is missing named template parts.")
		End If

		' From here on each cached URI is replayed: a stored URI becomes a new BitmapImage, and
		' Nothing becomes an empty BitmapImage so no picture is shown.
		If m_GenderTypeUri IsNot Nothing Then
			m_GenderIcon.Source = New BitmapImage(m_GenderTypeUri)
		Else
			m_GenderIcon.Source = New BitmapImage()
		End If

		If m_StatusUri IsNot Nothing Then
			m_StatusIcon.Source = New BitmapImage(m_StatusUri)
			' Status and food issuance icons also get their tooltip text restored, since their
			' handlers may have run while the parts were still Nothing.
			m_StatusIcon.SetValue(AdvancedToolTip.TextProperty, m_ToolTip)
		Else
			m_StatusIcon.Source = New BitmapImage()
		End If

		If m_FosterCategoryUri IsNot Nothing Then
			m_FosterCategoryIcon.Source = New BitmapImage(m_FosterCategoryUri)
		Else
			m_FosterCategoryIcon.Source = New BitmapImage()
		End If

		If m_RiskUri IsNot Nothing Then
			m_RiskIcon.Source = New BitmapImage(m_RiskUri)
		Else
			m_RiskIcon.Source = New BitmapImage()
		End If

		' Only the source is restored here; the indicator's Visibility is left as the template
		' defines it.
		If m_DirtyIndicatorUri IsNot Nothing Then
			m_DirtyIndicatorIcon.Source = New BitmapImage(m_DirtyIndicatorUri)
		Else
			m_DirtyIndicatorIcon.Source = New BitmapImage()
		End If

		If m_FirstMonthFoodIssuanceStatusIconUri IsNot Nothing Then
			m_FirstMonthFoodIssuanceStatusIcon.Source = New BitmapImage(m_FirstMonthFoodIssuanceStatusIconUri)
			m_FirstMonthFoodIssuanceStatusIcon.SetValue(AdvancedToolTip.TextProperty, m_FirstMonthFoodIssuanceStatusIconToolTip)
		Else
			m_FirstMonthFoodIssuanceStatusIcon.Source = New BitmapImage()
		End If

		If m_SecondMonthFoodIssuanceStatusIconUri IsNot Nothing Then
			m_SecondMonthFoodIssuanceStatusIcon.Source = New BitmapImage(m_SecondMonthFoodIssuanceStatusIconUri)
			m_SecondMonthFoodIssuanceStatusIcon.SetValue(AdvancedToolTip.TextProperty, m_SecondMonthFoodIssuanceStatusIconToolTip)
		Else
			m_SecondMonthFoodIssuanceStatusIcon.Source = New BitmapImage()
		End If

		If m_ThirdMonthFoodIssuanceStatusIconUri IsNot Nothing Then
			m_ThirdMonthFoodIssuanceStatusIcon.Source = New BitmapImage(m_ThirdMonthFoodIssuanceStatusIconUri)
			m_ThirdMonthFoodIssuanceStatusIcon.SetValue(AdvancedToolTip.TextProperty, m_ThirdMonthFoodIssuanceStatusIconToolTip)
		Else
			m_ThirdMonthFoodIssuanceStatusIcon.Source = New BitmapImage()
		End If

		' The same details object becomes the callout's content, and the same callout is stored in
		' AdornedPanelService.PanelContentProperty on this control each time the template is
		' applied.
		m_CalloutControl.Content = m_ParticipantDetails
		SetValue(AdornedPanelService.PanelContentProperty, m_CalloutControl)

	End Sub

End Class
