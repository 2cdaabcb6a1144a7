Imports System.ComponentModel
Imports System.Reflection

Namespace Tormevo.Framework

    ''' <summary>
    ''' Wraps an item so a grid row can edit it and cancel the edit: BeginEdit keeps the item's
    ''' writable property values, CancelEdit puts them back.
    ''' </summary>
    Public Class WrappedEditableGeneric(Of T)
        Implements IEditableObject

        Private m_Snapshot As Dictionary(Of PropertyInfo, Object)

        Public Property Item As T

        Public Sub BeginEdit() Implements IEditableObject.BeginEdit
            If m_Snapshot IsNot Nothing OrElse Item Is Nothing Then Return
            m_Snapshot = Item.GetType().GetProperties().Where(Function(p) p.CanRead AndAlso p.CanWrite AndAlso p.GetIndexParameters().Length = 0).ToDictionary(Function(p) p, Function(p) p.GetValue(Item))
        End Sub

        Public Sub CancelEdit() Implements IEditableObject.CancelEdit
            If m_Snapshot Is Nothing Then Return
            For Each entry In m_Snapshot
                entry.Key.SetValue(Item, entry.Value)
            Next
            m_Snapshot = Nothing
        End Sub

        Public Sub EndEdit() Implements IEditableObject.EndEdit
            m_Snapshot = Nothing
        End Sub

    End Class

End Namespace
