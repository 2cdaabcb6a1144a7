''' <summary>
''' The locations a web browser's map page shows, bindable as an attached property.
''' </summary>
Public Class WebBrowserUtility

    Public Shared ReadOnly BindableLocationProperty As DependencyProperty = DependencyProperty.RegisterAttached("BindableLocation", GetType(IEnumerable), GetType(WebBrowserUtility), New PropertyMetadata(Nothing))

    ''' <summary>The locations bound to the browser; none when nothing is bound.</summary>
    Public Shared Function GetBindableLocation(browser As DependencyObject) As IEnumerable(Of Object)
        Dim locations = TryCast(browser.GetValue(BindableLocationProperty), IEnumerable)
        If locations Is Nothing Then Return Enumerable.Empty(Of Object)()
        Return locations.Cast(Of Object)()
    End Function

    Public Shared Sub SetBindableLocation(browser As DependencyObject, value As IEnumerable)
        browser.SetValue(BindableLocationProperty, value)
    End Sub

End Class
