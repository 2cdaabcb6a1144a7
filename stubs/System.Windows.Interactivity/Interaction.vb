''' Stand-in for System.Windows.Interactivity.Interaction: the Behaviors and Triggers attached properties.
''' The collection for an element is made on first read and attached to that element.
Imports System.Windows

Namespace System.Windows.Interactivity

    ''' <summary>Gives each element its BehaviorCollection and TriggerCollection.</summary>
    Public NotInheritable Class Interaction

#Region "Fields"
        Private Shared ReadOnly BehaviorsProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("ShadowBehaviors", GetType(BehaviorCollection), GetType(Interaction), New FrameworkPropertyMetadata(Nothing, AddressOf OnCollectionChanged))
        Private Shared ReadOnly TriggersProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("ShadowTriggers", GetType(TriggerCollection), GetType(Interaction), New FrameworkPropertyMetadata(Nothing, AddressOf OnCollectionChanged))
#End Region

#Region "Constructor"
        Private Sub New()
        End Sub
#End Region

#Region "Methods"
        ''' <summary>The behaviors attached to obj; adding one attaches it.</summary>
        Public Shared Function GetBehaviors(obj As DependencyObject) As BehaviorCollection
            Return DirectCast(GetCollection(obj, BehaviorsProperty, Function() New BehaviorCollection()), BehaviorCollection)
        End Function

        ''' <summary>The triggers attached to obj; adding one attaches it and its actions.</summary>
        Public Shared Function GetTriggers(obj As DependencyObject) As TriggerCollection
            Return DirectCast(GetCollection(obj, TriggersProperty, Function() New TriggerCollection()), TriggerCollection)
        End Function

        ''' <summary>The collection the property holds for obj; made and set (so attached) on first read.</summary>
        Private Shared Function GetCollection(obj As DependencyObject, collectionProperty As DependencyProperty, make As Func(Of Object)) As Object
            Dim collection As Object = obj.GetValue(collectionProperty)
            If collection Is Nothing Then
                collection = make()
                obj.SetValue(collectionProperty, collection)
            End If
            Return collection
        End Function

        Private Shared Sub OnCollectionChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim oldCollection As IAttachedObject = TryCast(e.OldValue, IAttachedObject)
            If oldCollection IsNot Nothing Then oldCollection.Detach()
            Dim newCollection As IAttachedObject = TryCast(e.NewValue, IAttachedObject)
            If newCollection IsNot Nothing Then newCollection.Attach(d)
        End Sub
#End Region

    End Class

End Namespace
