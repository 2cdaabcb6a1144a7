' Resolves a dependency object from a path relative to a host element and hands one of its
' properties, with this item's BridgedValue, to AddBindingDP. BindToTarget uses Source, TargetPath
' and NamespaceKeys to set Target. A change of Target or TargetPropertyPath runs
' BindTargetToTargetValue. Both steps return early until Source is set and loaded, so an item
' whose host is not yet loaded waits for the Loaded event and then runs Update.
' BindingBridgeCollection is the freezable list that BindingBridge attaches to elements.
Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Data

Public Class BindingBridgeCollection
    Inherits FreezableCollection(Of BindingBridgeItem)
End Class

''' <summary>
''' Represents a Command and a Command Target within an VB XAML file
''' </summary>
''' <remarks>added for NetClinic 1.0 to allow use of xaml to bind to locator with commands that 
''' contain a parameter (class member) and ensures that xaml only has ONE dependency on the
''' ViewModel assembly
''' </remarks>
Public Class BindingBridgeItem
    Inherits Freezable
    ''' <summary>
    ''' Fallback namespace entries for items whose NamespaceKeys is Nothing. The same list instance
    ''' is handed to every such item, so changing it affects all of them.
    ''' </summary>
    Public Shared Property DefaultNamespaceValues As IList(Of String)

    ''' <summary>
    ''' Two entries, e.g. prefix vm maps to Tormevo.Clinic.ViewModel.
    ''' </summary>
    Shared Sub New()
        Dim namespaceValues As IList(Of String) = New List(Of String)()
        namespaceValues.Add("v=Tormevo.Clinic.View")
        namespaceValues.Add("vm=Tormevo.Clinic.ViewModel")
        DefaultNamespaceValues = namespaceValues
    End Sub

    ''' <summary>
    ''' Setting Source runs OnSourceChanged, which starts the resolution; BindingBridge sets it for
    ''' each item in its collection.
    ''' </summary>
    Public Shared ReadOnly SourceProperty As DependencyProperty = DependencyProperty.Register("Source", GetType(FrameworkElement), GetType(BindingBridgeItem), New PropertyMetadata(Nothing, New PropertyChangedCallback(AddressOf OnSourceChanged)))
    Public Property Source As FrameworkElement
        Get
            Return DirectCast(GetValue(SourceProperty), FrameworkElement)
        End Get
        Set(ByVal value As FrameworkElement)
            SetValue(SourceProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Each shared callback follows one pattern: it casts the changed object to BindingBridgeItem,
    ''' ignores anything else, and forwards to the instance method of the same name.
    ''' </summary>
    Public Shared Sub OnSourceChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim bbrItem As BindingBridgeItem = TryCast(d, BindingBridgeItem)
        If bbrItem Is Nothing Then
            Return
        End If

        bbrItem.OnSourceChanged(e)
    End Sub

    Public Shared ReadOnly NamespaceKeysProperty As DependencyProperty = DependencyProperty.Register("NamespaceKeys", GetType(IList(Of String)), GetType(BindingBridgeItem), New PropertyMetadata(DefaultNamespaceValues))

    Public Property NamespaceKeys As IList(Of String)
        Get
            ' A stored Nothing, whether never set or set explicitly, is replaced by the shared
            ' defaults and written back, so later reads return the stored list directly.
            If GetValue(NamespaceKeysProperty) Is Nothing Then
                SetValue(NamespaceKeysProperty, DefaultNamespaceValues)
                Return DefaultNamespaceValues
            End If

            Return DirectCast(GetValue(NamespaceKeysProperty), IList(Of String))
        End Get
        Set(ByVal value As IList(Of String))
            SetValue(NamespaceKeysProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Holds a DependencyProperty rather than a path; it names the property of Target that is
    ''' passed to AddBindingDP.
    ''' </summary>
    Public Shared ReadOnly TargetPropertyPathProperty As DependencyProperty = DependencyProperty.Register("TargetPropertyPath", GetType(System.Windows.DependencyProperty), GetType(BindingBridgeItem), New PropertyMetadata(Nothing, New PropertyChangedCallback(AddressOf OnTargetPropertyPathChanged)))
    Public Property TargetPropertyPath As DependencyProperty
        Get
            Return DirectCast(GetValue(TargetPropertyPathProperty), DependencyProperty)
        End Get
        Set(ByVal value As DependencyProperty)
            SetValue(TargetPropertyPathProperty, value)
        End Set
    End Property

    Public Shared Sub OnTargetPropertyPathChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim bbrItem As BindingBridgeItem = TryCast(d, BindingBridgeItem)
        If bbrItem Is Nothing Then
            Return
        End If

        bbrItem.OnTargetPropertyPathChanged(e)
    End Sub

    ''' <summary>
    ''' BindToTarget writes this value, and any change to it, from there or from markup, triggers
    ''' BindTargetToTargetValue.
    ''' </summary>
    Public Shared ReadOnly TargetProperty As DependencyProperty = DependencyProperty.Register("Target", GetType(DependencyObject), GetType(BindingBridgeItem), New PropertyMetadata(Nothing, New PropertyChangedCallback(AddressOf OnTargetChanged)))
    Public Property Target As DependencyObject
        Get
            Return DirectCast(GetValue(TargetProperty), DependencyObject)
        End Get
        Set(ByVal value As DependencyObject)
            SetValue(TargetProperty, value)
        End Set
    End Property

    Public Shared Sub OnTargetChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim bbrItem As BindingBridgeItem = TryCast(d, BindingBridgeItem)
        If bbrItem Is Nothing Then
            Return
        End If

        bbrItem.OnTargetChanged(e)
    End Sub

    Public Shared ReadOnly TargetPathProperty As DependencyProperty = DependencyProperty.Register("TargetPath", GetType(PropertyPath), GetType(BindingBridgeItem), New PropertyMetadata(Nothing, New PropertyChangedCallback(AddressOf OnTargetPathChanged)))
    Public Property TargetPath As PropertyPath
        Get
            Return DirectCast(GetValue(TargetPathProperty), PropertyPath)
        End Get
        Set(ByVal value As PropertyPath)
            SetValue(TargetPathProperty, value)
        End Set
    End Property

    Public Shared Sub OnTargetPathChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim bbrItem As BindingBridgeItem = TryCast(d, BindingBridgeItem)
        If bbrItem Is Nothing Then
            Return
        End If

        bbrItem.OnTargetPathChanged(e)
    End Sub

    ''' <summary>
    ''' BindTargetToTargetValue passes this property to AddBindingDP. It is typed as Object, so it
    ''' accepts a value of any type.
    ''' </summary>
    Public Shared ReadOnly BridgedValueProperty As DependencyProperty = DependencyProperty.Register("BridgedValue", GetType(Object), GetType(BindingBridgeItem), New PropertyMetadata(Nothing, New PropertyChangedCallback(AddressOf OnBridgedValueChanged)))
    Public Property BridgedValue As Object
        Get
            Return GetValue(BridgedValueProperty)
        End Get
        Set(ByVal value As Object)
            SetValue(BridgedValueProperty, value)
        End Set
    End Property

    Public Shared Sub OnBridgedValueChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim bbrItem As BindingBridgeItem = TryCast(d, BindingBridgeItem)
        If bbrItem Is Nothing Then
            Return
        End If

        bbrItem.OnBridgedValueChanged(e)
    End Sub

    Public Sub OnTargetPropertyPathChanged(ByVal e As DependencyPropertyChangedEventArgs)
        BindTargetToTargetValue()
    End Sub

    Public Sub OnTargetPathChanged(ByVal e As DependencyPropertyChangedEventArgs)
        BindToTarget()
    End Sub

    ''' <summary>
    ''' While the host is not loaded, resolution is deferred to its Loaded event, because
    ''' BindToTarget would return early anyway.
    ''' </summary>
    Public Sub OnSourceChanged(ByVal e As DependencyPropertyChangedEventArgs)
        If Not Source.IsLoaded Then
            AddHandler Source.Loaded, AddressOf OnSourceLoaded
            Return
        End If

        BindToTarget()
    End Sub

    Public Sub OnTargetChanged(ByVal e As DependencyPropertyChangedEventArgs)
        BindTargetToTargetValue()
    End Sub

    Public Sub OnBridgedValueChanged(ByVal e As DependencyPropertyChangedEventArgs)
    End Sub

    Public Sub OnSourceLoaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        'typecheck for conversion
        Dim fe As FrameworkElement = TryCast(sender, FrameworkElement)
        If fe Is Nothing Then
            Return
        End If

        'establish the bindings
        Update()

        'remove the loaded handler since it is a single use event
        RemoveHandler Source.Loaded, AddressOf OnSourceLoaded
    End Sub

    ''' <summary>
    ''' Resolves Target from Source by TargetPath. It does nothing while Source is missing or
    ''' unloaded, or while no TargetPath is set. Assigning Target fires OnTargetChanged only when
    ''' the resolved object differs from the current one.
    ''' </summary>
    Public Sub BindToTarget()
        If Source Is Nothing Then
            Return
        End If

        If Not Source.IsLoaded Then
            Return
        End If

        If TargetPath Is Nothing Then
            Return
        End If

        ' If this yields Nothing, BindTargetToTargetValue skips binding until Target is set again.
        Target = Source.GetPropertyFromPath(Of DependencyObject)(TargetPath.Path, NamespaceKeys)
    End Sub

    ''' <summary>
    ''' Calls AddBindingDP on Target with this item, BridgedValueProperty, TargetPropertyPath and
    ''' the default update trigger. All four guards must pass, so it runs only once Source is loaded
    ''' and both Target and TargetPropertyPath are known.
    ''' </summary>
    Public Sub BindTargetToTargetValue()
        If Source Is Nothing Then
            Return
        End If

        If Not Source.IsLoaded Then
            Return
        End If

        If TargetPropertyPath Is Nothing Then
            Return
        End If

        If Target Is Nothing Then
            Return
        End If

        Target.AddBindingDP(Me, BridgedValueProperty, TargetPropertyPath, UpdateSourceTrigger.Default)
    End Sub

    ''' <summary>
    ''' Order matters: BindToTarget first refreshes Target, and the explicit second step covers the
    ''' cases where no change callback fires. Example: markup sets Target and TargetPropertyPath
    ''' directly and gives no TargetPath. Both callbacks bailed out while Source was unloaded,
    ''' BindToTarget returns early, and only this second call adds the binding.
    ''' </summary>
    Public Sub Update()
        BindToTarget()
        BindTargetToTargetValue()
    End Sub

    ''' <summary>
    ''' Freezable requires this override to create the blank instance used when the item is cloned
    ''' or a frozen copy is made.
    ''' </summary>
    Protected Overrides Function CreateInstanceCore() As Freezable
        Return New BindingBridgeItem()
    End Function
End Class
