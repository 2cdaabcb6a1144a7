' Turns a WPF Popup into a modal dialog. On opening, it disables the application's main window
' when IsApplicationModal is set, and the control in PopupParent when IsModal is set. On closing,
' it re-enables the same targets. In both cases it also toggles the Child of the enclosing
' ModalPopupControl that PopupBehavior finds for PopupParent, so a nested popup locks its outer
' popup too. The Closed handler re-reads the flags, so IsModal, IsApplicationModal and PopupParent
' must not change while the popup is open, or a target stays disabled.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

''' <summary>
''' Interaction logic for PopupControl.xaml
''' </summary>
Partial Public Class ModalPopupControl

    Inherits Popup

#Region "Shared Variables/Properties"
    ''' <summary>
    ''' These are registered without metadata, so the UIElement, String and Control properties
    ''' default to Nothing and the Boolean ones to False.
    ''' </summary>
    Public Shared m_PopupContentProperty As DependencyProperty = DependencyProperty.Register("PopupContent", GetType(UIElement), GetType(ModalPopupControl))
    Public Shared m_PopupTitleProperty As DependencyProperty = DependencyProperty.Register("PopupTitle", GetType(String), GetType(ModalPopupControl))
    Public Shared m_IsModalProperty As DependencyProperty = DependencyProperty.Register("IsModal", GetType(Boolean), GetType(ModalPopupControl))
    Public Shared m_IsApplicationModalProperty As DependencyProperty = DependencyProperty.Register("IsApplicationModal", GetType(Boolean), GetType(ModalPopupControl))
    Public Shared m_PopupParent As DependencyProperty = DependencyProperty.Register("PopupParent", GetType(Control), GetType(ModalPopupControl))
    Public Shared m_IsPopupResultValidProperty As DependencyProperty = DependencyProperty.Register("IsPopupResultValid", GetType(Boolean), GetType(ModalPopupControl))
#End Region

    Public Property PopupContent() As UIElement
        Get
            ' GetValue returns Object, and this implicit narrowing to UIElement compiles only with
            ' Option Strict off.
            Return GetValue(m_PopupContentProperty)
        End Get
        Set(ByVal value As UIElement)
            SetValue(m_PopupContentProperty, value)
        End Set
    End Property

    Public Property PopupTitle() As String
        Get
            Return CStr(GetValue(m_PopupTitleProperty))
        End Get
        Set(ByVal value As String)
            SetValue(m_PopupTitleProperty, value)
        End Set
    End Property

    Public Property IsModal() As Boolean
        Get
            Return CBool(GetValue(m_IsModalProperty))
        End Get
        Set(ByVal value As Boolean)
            SetValue(m_IsModalProperty, value)
        End Set
    End Property

    Public Property IsApplicationModal() As Boolean
        Get
            Return CBool(GetValue(m_IsApplicationModalProperty))
        End Get
        Set(ByVal value As Boolean)
            SetValue(m_IsApplicationModalProperty, value)
        End Set
    End Property

    Public Property PopupParent() As Control
        Get
            Return GetValue(m_PopupParent)
        End Get
        Set(ByVal value As Control)
            SetValue(m_PopupParent, value)
        End Set
    End Property

    Public Property IsPopupResultValid() As Boolean
        Get
            Return CBool(GetValue(m_IsPopupResultValidProperty))
        End Get
        Set(ByVal value As Boolean)
            SetValue(m_IsPopupResultValidProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Based on the modal state, disable IsEnabled state from Main Window
    ''' </summary>
    Private Sub PopupControl_Opened(ByVal sender As Object, ByVal e As EventArgs)
        ' When both flags are set, the enclosing popup is disabled twice with the same value, and
        ' the second call changes nothing.
        If (IsApplicationModal) Then
            Application.Current.MainWindow.IsEnabled = False
            ChangeParentPopupEnabled(False)
        End If

        If (IsModal) Then
            ' With IsModal set but PopupParent empty, nothing is disabled, including any enclosing
            ' popup.
            If PopupParent IsNot Nothing Then
                PopupParent.IsEnabled = False
                ChangeParentPopupEnabled(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Based on the modal state, enable IsEnabled state from Main Window again
    ''' </summary>
    Private Sub PopupControl_Closed(ByVal sender As Object, ByVal e As EventArgs)
        If (IsApplicationModal) Then
            Application.Current.MainWindow.IsEnabled = True
            ChangeParentPopupEnabled(True)
        End If

        If (IsModal) Then
            If PopupParent IsNot Nothing Then
                PopupParent.IsEnabled = True
                ChangeParentPopupEnabled(True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Close Popup
    ''' </summary>
    Public Sub ClosePopup()
        IsOpen = False
    End Sub

    ''' <summary>
    ''' Nothing resets IsPopupResultValid when the popup opens, so a value from an earlier session
    ''' stays until it is set again.
    ''' </summary>
    Public Sub SetPopupIsValid(ByVal isValid As Boolean)
        IsPopupResultValid = isValid
    End Sub

    ''' <summary>
    ''' Cancel Popup, so Close it
    ''' </summary>
    Private Sub Cancel_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' The result is marked invalid before IsOpen changes, so it already reads False when
        ' closing begins.
        SetPopupIsValid(False)
        ClosePopup()
    End Sub

    ''' <summary>
    ''' To change all the parent in case of nested popupcontrol
    ''' </summary>
    Private Sub ChangeParentPopupEnabled(ByVal isEnabled As Boolean)
        ' Only the popup returned for PopupParent is changed, and it is that popup's Child that
        ' gets toggled rather than the popup itself, so its content is disabled while it stays
        ' open.
        Dim parentPopup As ModalPopupControl = PopupBehavior.GetParentPopup(PopupParent)
        If parentPopup IsNot Nothing Then
            parentPopup.Child.IsEnabled = isEnabled
        End If
    End Sub

End Class
