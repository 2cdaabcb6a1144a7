Imports System.Reflection

Namespace Tormevo.Framework

    ''' <summary>
    ''' Finds members and reads property values by name.
    ''' </summary>
    Public Module Reflection

        ''' <summary>The public instance and shared methods of the type, its base types' included.</summary>
        Public Function FindMethods(type As Type) As IEnumerable(Of MethodInfo)
            Return type.GetMethods(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.FlattenHierarchy)
        End Function

        ''' <summary>The public instance properties of the type.</summary>
        Public Function FindProperties(type As Type) As IEnumerable(Of PropertyInfo)
            Return type.GetProperties(BindingFlags.Public Or BindingFlags.Instance)
        End Function

        ''' <summary>The value of the named property of the item, Nothing when it has none.</summary>
        Public Function GetPropertyValue(Of T)(item As Object, propertyName As String) As T
            If item Is Nothing Then Return Nothing
            Dim info As PropertyInfo = item.GetType().GetProperty(propertyName)
            If info Is Nothing Then Return Nothing
            Return CType(info.GetValue(item, Nothing), T)
        End Function

        ''' <summary>The element at the index of the named list property of the item.</summary>
        Public Function GetPropertyValue(Of T)(item As Object, propertyName As String, index As Integer) As T
            Dim list = GetPropertyValue(Of IList)(item, propertyName)
            If list Is Nothing Then Return Nothing
            Return CType(list(index), T)
        End Function

    End Module

End Namespace
