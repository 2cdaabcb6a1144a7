' Keeps two dependency properties, the string SSN and the untyped SSNNumbers, mirrored onto each
' other. A change to either one copies the new value into the other only when they differ, and
' that check ends the round trip. For example, setting SSNNumbers to "12" sets SSN to "12", whose
' callback finds SSNNumbers already "12" and stops.
Option Explicit On 
Option Strict On 
Option Infer On 

Imports System.Windows.Controls
Imports System.Windows
Imports System.ComponentModel
Imports Tormevo.Framework.ViewModel
Imports Tormevo.Logging
Imports Microsoft.VisualBasic

public class SSNControl : Inherits MaskedTextBox
    Public Shared ReadOnly SSNNumbersProperty As DependencyProperty =
        DependencyProperty.Register("SSNNumbers", GetType(Object), GetType(SSNControl), new PropertyMetadata(Nothing, AddressOf OnSSNNumbersChanged))
    public Shared ReadOnly SSNProperty As DependencyProperty =
        DependencyProperty.Register("SSN", GetType(String), GetType(SSNControl), new PropertyMetadata(string.Empty, AddressOf OnSSNChanged))

    Public Property SSNNumbers As Object
        Get
            Return GetValue(SSNNumbersProperty)
        End Get
        Set(ByVal value As Object)
            SetValue(SSNNumbersProperty,value)
        End Set
    End Property
    Public Shared Sub OnSSNNumbersChanged(d as DependencyObject,e As DependencyPropertyChangedEventArgs)
        Dim SSNCtrl as SSNControl=TryCast(d,SSNControl)
        If SSNCtrl Is Nothing Then Return 
        SSNCtrl.OnSSNNumbersChanged(e)
    End Sub
    Public Sub OnSSNNumbersChanged(e As DependencyPropertyChangedEventArgs)
        ' Clearing SSNNumbers to Nothing while SSN holds text sets SSN to "", whose callback then
        ' writes string.Empty back, so SSNNumbers ends as an empty string rather than Nothing.
        If e.NewValue is Nothing Then
            SSN=""
        Else
            ' SSN starts as string.Empty, so it is Nothing only if it was set to Nothing
            ' explicitly.
            if SSN Is Nothing Then
                SSN= CStr(e.NewValue)
            Else
                if SSN <> e.newValue.ToString then
                    SSN= CStr(e.NewValue)
                End If
            End If
        End If
    End Sub
    Public Property SSN as String
        Get
            Return CStr(GetValue(SSNProperty))
        End Get
        Set(value As String)
            SetValue(SSNProperty,value )
        End Set
    End Property
    Public Shared Sub OnSSNChanged(d As DependencyObject,e As DependencyPropertyChangedEventArgs)
        Dim SSNCtrl as SSNControl=TryCast(d,SSNControl)
        If SSNCtrl Is Nothing Then Return 
        SSNCtrl.OnSSNChanged(e)
    End Sub
    Public Sub OnSSNChanged(e As DependencyPropertyChangedEventArgs)
        ' Both Nothing and an empty SSN map to string.Empty, so the other property never receives
        ' Nothing from this side.
        If e.NewValue Is Nothing OrElse CStr(e.NewValue) Is String.Empty then
            SSNNumbers = string.Empty
        Else
            If SSNNumbers is nothing then
                SSNNumbers= CStr(e.NewValue)
            Else
                ' The values are compared as strings, which means SSNNumbers is expected to hold a
                ' value that CStr can convert.
                If CStr(SSNNumbers) <> CStr(e.NewValue) then
                    SSNNumbers= CStr(e.NewValue)
                End If
            End If
        End If
    End Sub
End Class
