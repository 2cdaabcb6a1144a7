' Lets any FrameworkElement show a floating panel in the adorner layer of ShellPage.CurrentPage in
' place of a standard WPF tooltip. Setting PanelContent attaches Loaded, keyboard-focus and
' ToolTipOpening handlers, and the content's type picks the callout or adorning style. Each of
' those triggers ends in OpenToolTip, which wraps the content in a content control, builds an
' AdorningPanel around it and adds it to the page's layer. All state lives in attached values on
' the element, such as IsCalloutPanel, VisibilityControled, DisplayDuration, FocusRequired and
' OverridePanelContentDataContext, and these are read when the panel opens. PanelContent must be
' set before any handler is attached.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Documents
Imports System.Windows.Media
Imports Tormevo.Clinic.View.AttachedBehaviors.Extentions


''' <summary>
''' Every member except RemoveAdornedPanelFromElement is Shared; that one still needs an instance
''' even though it reads no instance state.
''' </summary>
Public Class AdornedPanelService
  ''' <summary>
  ''' Assigning this is what switches the behavior on, because its callback attaches the handlers.
  ''' The value may be a CalloutContentControl, an AdorningPanelContentControl or any other object.
  ''' </summary>
  Public Shared ReadOnly PanelContentProperty As DependencyProperty = DependencyProperty.RegisterAttached(Name:="PanelContent", _
                                                                                                          propertyType:=GetType(Object), _
                                                                                                          ownerType:=GetType(AdornedPanelService), _
                                                                                                          defaultMetadata:= _
                                                                                                            New UIPropertyMetadata(defaultvalue:=False, _
                                                                                                                                    propertyChangedCallback:=AddressOf OnPanelContentChanged))

  ''' <summary>
  ''' Not read directly here; each new panel binds its FocusControled property to this value on the
  ''' adorned element.
  ''' </summary>
  Public Shared ReadOnly FocusRequiredProperty As DependencyProperty = DependencyProperty.RegisterAttached(Name:="FocusRequired", _
                                                                                                         propertyType:=GetType(Boolean), _
                                                                                                         ownerType:=GetType(AdornedPanelService), _
                                                                                                         defaultMetadata:= _
                                                                                                           New UIPropertyMetadata(defaultvalue:=True))

  ''' <summary>
  ''' Only the callout path reads this. When True, the content control keeps its own DataContext;
  ''' when False (the default) it is given the element's DataContext.
  ''' </summary>
  Public Shared ReadOnly OverridePanelContentDataContextProperty As DependencyProperty = DependencyProperty.RegisterAttached(Name:="OverridePanelContentDataContext", _
                                                                                                          propertyType:=GetType(Boolean), _
                                                                                                          ownerType:=GetType(AdornedPanelService), _
                                                                                                          defaultMetadata:= _
                                                                                                            New UIPropertyMetadata(defaultvalue:=False))

  ' Max Height property definition
  Public Shared ReadOnly MaxHeightProperty As DependencyProperty = DependencyProperty.RegisterAttached(Name:="MaxHeight", _
                                                                                                        propertyType:=GetType(Double), _
                                                                                                        ownerType:=GetType(AdornedPanelService), _
                                                                                                        defaultMetadata:= _
                                                                                                          New UIPropertyMetadata(defaultvalue:=Double.NaN))

  ' Max Width property definition
  Public Shared ReadOnly MaxWidthProperty As DependencyProperty = DependencyProperty.RegisterAttached(Name:="MaxWidth", _
                                                                                                      propertyType:=GetType(Double), _
                                                                                                      ownerType:=GetType(AdornedPanelService), _
                                                                                                      defaultMetadata:= _
                                                                                                        New UIPropertyMetadata(defaultvalue:=Double.NaN))

  ' Min Height property definition
  Public Shared ReadOnly MinHeightProperty As DependencyProperty = DependencyProperty.RegisterAttached(Name:="MinHeight", _
                                                                                                        propertyType:=GetType(Double), _
                                                                                                        ownerType:=GetType(AdornedPanelService), _
                                                                                                        defaultMetadata:= _
                                                                                                          New UIPropertyMetadata(defaultvalue:=Double.NaN))

  ' Min Width property definition
  Public Shared ReadOnly MinWidthProperty As DependencyProperty = DependencyProperty.RegisterAttached(Name:="MinWidth", _
                                                                                                      propertyType:=GetType(Double), _
                                                                                                      ownerType:=GetType(AdornedPanelService), _
                                                                                                      defaultMetadata:= _
                                                                                                        New UIPropertyMetadata(defaultvalue:=Double.NaN))

  ' Delay property definition
  Public Shared ReadOnly DelayProperty As DependencyProperty = DependencyProperty.RegisterAttached(Name:="Delay", _
                                                                                                    propertyType:=GetType(Integer), _
                                                                                                    ownerType:=GetType(AdornedPanelService), _
                                                                                                    defaultMetadata:= _
                                                                                                      New UIPropertyMetadata(defaultvalue:=0))

  ' DisplayDuration property definition
  Public Shared ReadOnly DisplayDurationProperty As DependencyProperty = DependencyProperty.RegisterAttached(Name:="DisplayDuration", _
                                                                                                              propertyType:=GetType(Integer), _
                                                                                                              ownerType:=GetType(AdornedPanelService), _
                                                                                                              defaultMetadata:= _
                                                                                                                New UIPropertyMetadata(defaultvalue:=0, propertyChangedCallback:=AddressOf OnDisplayDurationChanged))

  ''' <summary>
  ''' Although the default is True, OnPanelContentChanged overwrites this whenever PanelContent gets
  ''' a non-null value. A value set before PanelContent is therefore lost, while one set afterwards
  ''' is kept.
  ''' </summary>
  Public Shared ReadOnly IsCalloutPanelProperty As DependencyProperty = DependencyProperty.RegisterAttached(Name:="IsCalloutPanel", _
                                                                              propertyType:=GetType(Boolean), _
                                                                              ownerType:=GetType(AdornedPanelService), _
                                                                              defaultMetadata:= _
                                                                                New UIPropertyMetadata(defaultvalue:=True))

  ''' <summary>
  ''' Read only when Loaded fires, to decide on an immediate open, and copied into the panel's
  ''' ContextMode each time a panel is built.
  ''' </summary>
  Public Shared ReadOnly VisibilityControledProperty As DependencyProperty = DependencyProperty.RegisterAttached(Name:="VisibilityControled", _
                                                                        propertyType:=GetType(Boolean), _
                                                                        ownerType:=GetType(AdornedPanelService), _
                                                                        defaultMetadata:= _
                                                                          New UIPropertyMetadata(defaultvalue:=False, propertyChangedCallback:=AddressOf OnVisibilityControledChanged))

  ''' <summary>
  ''' Re-wires the element on every PanelContent change and records which panel style the new
  ''' content implies.
  ''' </summary>
  Public Shared Sub OnPanelContentChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)

    ' check the target object is a framework element
    Dim fe As FrameworkElement = TryCast(sender, FrameworkElement)

    ' should never happen
    If fe Is Nothing Then Exit Sub

    ' Removing the handlers first keeps them from being attached twice when PanelContent changes
    ' again. Removing a handler that was never added does nothing. A Nothing value leaves the
    ' element with no handlers at all.
    RemoveHandler fe.Loaded, AddressOf OnToolTipLoaded
    RemoveHandler fe.ToolTipOpening, AddressOf OnToolTipOpening
    RemoveHandler fe.IsKeyboardFocusWithinChanged, AddressOf OnToolTipOpeningFromFocus

    If Not (e.NewValue Is Nothing) Then
      ' Only a CalloutContentControl selects the callout style. An AdorningPanelContentControl, a
      ' string or any other object selects the adorning style.
      If TypeOf e.NewValue Is CalloutContentControl Then
        fe.SetValue(IsCalloutPanelProperty, True)
      ElseIf TypeOf e.NewValue Is AdorningPanelContentControl Then
        fe.SetValue(IsCalloutPanelProperty, False)
      Else
        fe.SetValue(IsCalloutPanelProperty, False)
      End If
      ' Loaded, gaining keyboard focus within the element and a tooltip request are the three
      ' triggers that open the panel.
      AddHandler fe.Loaded, AddressOf OnToolTipLoaded
      AddHandler fe.IsKeyboardFocusWithinChanged, AddressOf OnToolTipOpeningFromFocus
      AddHandler fe.ToolTipOpening, AddressOf OnToolTipOpening

    End If

  End Sub

  ''' <summary>
  ''' Runs each time the element loads, so it runs again when the element is re-added to the tree.
  ''' </summary>
  Public Shared Sub OnToolTipLoaded(ByVal sender As Object, ByVal e As RoutedEventArgs)


    Dim fe As FrameworkElement = TryCast(sender, FrameworkElement)
    If fe Is Nothing Then Exit Sub
    'set as default tooltip of " " 
    fe.ToolTip = " "

    ' The single-space ToolTip set just above gives WPF's tooltip service a value to act on, so
    ' hovering raises ToolTipOpening. When VisibilityControled is True, the panel is also opened
    ' at once on load with the element's DisplayDuration.
    If CBool(fe.GetValue(VisibilityControledProperty)) Then
      If CBool(fe.GetValue(IsCalloutPanelProperty)) Then
        OpenCallout(fe, CInt(fe.GetValue(DisplayDurationProperty)))
      Else
        OpenAdorningPanel(fe, CInt(fe.GetValue(DisplayDurationProperty)))
      End If
    End If

  End Sub

  ''' <summary>
  ''' Opens the panel with a duration of 0 when focus enters the element or one of its descendants.
  ''' </summary>
  Public Shared Sub OnToolTipOpeningFromFocus(ByVal sender As Object, ByVal e As DependencyPropertyChangedEventArgs)

    ' Losing focus (NewValue False) does nothing here, so any open panel is left as it is.
    If CBool(e.NewValue) = False Then Exit Sub

    Dim fe As FrameworkElement = TryCast(sender, FrameworkElement)
    If fe Is Nothing Then Exit Sub

    ' open the tooltip
    OpenToolTip(fe, 0)

  End Sub

  ''' <summary>
  ''' Same as OnToolTipOpening except that it passes the element's DisplayDuration instead of 0.
  ''' </summary>
  Public Shared Sub OnToolTipOpeningFromToolTip(ByVal sender As Object, ByVal e As RoutedEventArgs)

    ' Marking ToolTipOpening handled cancels WPF's own tooltip popup, so only the adorner is
    ' shown.
    e.Handled = True

    Dim fe As FrameworkElement = TryCast(sender, FrameworkElement)
    If fe Is Nothing Then Exit Sub

    ' open the tooltip
    OpenToolTip(fe, CInt(fe.GetValue(DisplayDurationProperty)))

  End Sub

  ''' <summary>
  ''' Hover path: it opens the panel with a duration of 0, whatever DisplayDuration holds.
  ''' </summary>
  Public Shared Sub OnToolTipOpening(ByVal sender As Object, ByVal e As RoutedEventArgs)

    ' Without this line, the " " tooltip set on load would pop up next to the panel.
    e.Handled = True

    Dim fe As FrameworkElement = TryCast(sender, FrameworkElement)
    If fe Is Nothing Then Exit Sub

    ' open the tooltip
    OpenToolTip(fe, 0)

  End Sub

  ''' <summary>
  ''' IsCalloutPanel, set from the content's type in OnPanelContentChanged, picks which builder
  ''' runs. DisplayDuration is passed through unchanged.
  ''' </summary>
  Public Shared Sub OpenToolTip(ByVal Element As FrameworkElement, ByVal DisplayDuration As Integer)

    If CBool(Element.GetValue(IsCalloutPanelProperty)) Then
      OpenCallout(Element, DisplayDuration)
    Else

      OpenAdorningPanel(Element, DisplayDuration)
    End If
  End Sub
  ''' <summary>
  ''' Builds a callout around the element's PanelContent and adds it to the current page's adorner
  ''' layer.
  ''' </summary>
  Private Shared Sub OpenCallout(ByVal Element As FrameworkElement, ByVal DisplayDuration As Integer)
    ' Passes AdorningPanel as the type so that panels of that type on the current page are cleared
    ' before the new one is added.
    RemoveAdornerFromElementThatCastsTo(Of AdorningPanel)(ShellPage.CurrentPage)

    Dim visControl As Boolean = CBool(Element.GetValue(VisibilityControledProperty))

    Dim contentControl As CalloutContentControl

    ' TryCast gives Nothing for any other content type, so the TypeOf test below is true exactly
    ' when this is not Nothing.
    Dim toolTipContent As CalloutContentControl = TryCast(Element.GetValue(PanelContentProperty), CalloutContentControl)


    If TypeOf toolTipContent Is CalloutContentControl Then
      contentControl = toolTipContent
    Else
      ' Other content, such as a string or a view model, is wrapped in a fresh
      ' CalloutContentControl, so the callout always has the same container.
      contentControl = New CalloutContentControl()
      contentControl.Content = Element.GetValue(PanelContentProperty)
    End If


    If toolTipContent IsNot Nothing Then
      contentControl.AdornedHorizontalAlignment = toolTipContent.AdornedHorizontalAlignment
      contentControl.AdornedVerticalAlignment = toolTipContent.AdornedVerticalAlignment
    End If

    ' This also replaces the DataContext of a CalloutContentControl the caller supplied, unless
    ' the override flag is True.
    If Not CBool(Element.GetValue(OverridePanelContentDataContextProperty)) Then
      ' transfer data context
      contentControl.DataContext = Element.DataContext
    End If


    ' create new tooltip and add to the adorner layer
    Dim Tooltip As New AdorningPanel(Element, contentControl, DisplayDuration)
    ' Ties the panel's FocusControled to the element's FocusRequired, so later changes to the
    ' attached value reach the panel.
    Tooltip.AddBindingDP(Element, FocusRequiredProperty, AdorningPanel.FocusControledProperty, UpdateSourceTrigger.Default, Nothing, Nothing, BindingMode.Default, Nothing)
    ' ContextMode mirrors VisibilityControled as it stands when the panel is built.
    Tooltip.ContextMode = visControl

    ' The current page must have an adorner layer above it; GetAdornerLayer returns Nothing when
    ' there is none.
    Dim aLayer As AdornerLayer = AdornerLayer.GetAdornerLayer(ShellPage.CurrentPage)
    aLayer.Add(Tooltip)

  End Sub

  ''' <summary>
  ''' Builds an adorning panel; unlike the callout path, it never copies the element's DataContext.
  ''' </summary>
  Private Shared Sub OpenAdorningPanel(ByVal Element As FrameworkElement, ByVal DisplayDuration As Integer)
    RemoveAdornerFromElementThatCastsTo(Of AdorningPanel)(ShellPage.CurrentPage)

    Dim visControl As Boolean = CBool(Element.GetValue(VisibilityControledProperty))
    Dim contentControl As AdorningPanelContentControl = TryCast(Element.GetValue(PanelContentProperty), AdorningPanelContentControl)

    Dim conControl As AdorningPanelContentControl

    ' When PanelContent is not an AdorningPanelContentControl, the new control's Content is the
    ' element itself, not the PanelContent value. For example, a string in PanelContent shows the
    ' element, not the string.
    If contentControl Is Nothing Then
      conControl = New AdorningPanelContentControl()
      conControl.Content = Element
    Else
      conControl = contentControl
    End If

    ' create new tooltip and add to the adorner layer
    Dim Tooltip As New AdorningPanel(Element, conControl, DisplayDuration)
    Tooltip.AddBindingDP(Element, FocusRequiredProperty, AdorningPanel.FocusControledProperty, UpdateSourceTrigger.Default, Nothing, Nothing, BindingMode.Default, Nothing)
    Tooltip.ContextMode = visControl

    ' DisplayTime is set explicitly here as well as being passed to the constructor; the callout
    ' path relies on the constructor alone.
    Tooltip.DisplayTime = DisplayDuration

    Dim aLayer As AdornerLayer = AdornerLayer.GetAdornerLayer(ShellPage.CurrentPage)
    aLayer.Add(Tooltip)

  End Sub

  ''' <summary>
  ''' Disposes the AdorningPanel that raised the event and ignores any other sender.
  ''' </summary>
  Private Shared Sub ToolTipDone(ByVal sender As Object, ByVal e As RoutedEventArgs)

    Dim tt As AdorningPanel = TryCast(sender, AdorningPanel)
    If tt Is Nothing Then Exit Sub

    tt.Dispose()

  End Sub


  ' <summary>
  ' Gets the PanelContent property.  This dependency property 
  ' indicates the UI content that should be shown in when a tooltip 
  ' is required.  Typially this would be a ToolTipContentPresenter
  ' </summary>
  Public Shared Function GetPanelContent(ByVal element As DependencyObject) As Object

    ' Returns whatever was stored, which may be a content control or any plain object.
    Return element.GetValue(PanelContentProperty)

  End Function

  ' <summary>
  ' Sets the PanelContent property.  This dependency property 
  ' indicates the UI content that should be shown in when a tooltip 
  ' is required.  Typially this would be a ToolTipContentPresenter
  ' </summary>
  Public Shared Sub SetPanelContent(ByVal element As DependencyObject, ByVal value As Object)

    ' Setting this runs OnPanelContentChanged, which attaches or detaches the handlers.
    element.SetValue(PanelContentProperty, value)

  End Sub

  ' <summary>
  ' Gets the FocusRequired property.
  ' </summary>
  Public Shared Function GetFocusRequired(ByVal element As DependencyObject) As Boolean

    ' The value is read through a binding on each new panel, not by this class's open methods.
    Return CBool(element.GetValue(FocusRequiredProperty))

  End Function

  ' <summary>
  ' Sets the FocusRequired property.
  ' </summary>
  Public Shared Sub SetFocusRequired(ByVal element As DependencyObject, ByVal value As Boolean)

    element.SetValue(FocusRequiredProperty, value)

  End Sub

  ' <summary>
  ' Gets the OverridePanelContentDataContext property.  When set, the
  ' panel content keeps its own data context.
  ' </summary>
  Public Shared Function GetOverridePanelContentDataContext(ByVal element As DependencyObject) As Boolean

    Return CBool(element.GetValue(OverridePanelContentDataContextProperty))

  End Function

  ' <summary>
  ' Sets the OverridePanelContentDataContext property.  When set, the
  ' panel content keeps its own data context.
  ' </summary>
  Public Shared Sub SetOverridePanelContentDataContext(ByVal element As DependencyObject, ByVal value As Boolean)

    element.SetValue(OverridePanelContentDataContextProperty, value)

  End Sub

  ' <summary>
  ' Gets the MaxHeight property.
  ' </summary>
  Public Shared Function GetMaxHeight(ByVal element As DependencyObject) As Double

    ' Defaults to Double.NaN, which by WPF convention means no limit; the same holds for the other
    ' three size properties.
    Return CDbl(element.GetValue(MaxHeightProperty))

  End Function

  ' <summary>
  ' Sets the MaxHeight property.
  ' </summary>
  Public Shared Sub SetMaxHeight(ByVal element As DependencyObject, ByVal value As Double)

    element.SetValue(MaxHeightProperty, value)

  End Sub

  ' <summary>
  ' Gets the MaxWidth property.
  ' </summary>
  Public Shared Function GetMaxWidth(ByVal element As DependencyObject) As Double

    Return CDbl(element.GetValue(MaxWidthProperty))

  End Function

  ' <summary>
  ' Sets the MaxWidth property.
  ' </summary>
  Public Shared Sub SetMaxWidth(ByVal element As DependencyObject, ByVal value As Double)

    element.SetValue(MaxWidthProperty, value)

  End Sub

  ' <summary>
  ' Gets the MinHeight property.
  ' </summary>
  Public Shared Function GetMinHeight(ByVal element As DependencyObject) As Double

    Return CDbl(element.GetValue(MinHeightProperty))

  End Function

  ' <summary>
  ' Sets the MinHeight property.
  ' </summary>
  Public Shared Sub SetMinHeight(ByVal element As DependencyObject, ByVal value As Double)

    element.SetValue(MinHeightProperty, value)

  End Sub

  ' <summary>
  ' Gets the MinWidth property.
  ' </summary>
  Public Shared Function GetMinWidth(ByVal element As DependencyObject) As Double

    Return CDbl(element.GetValue(MinWidthProperty))

  End Function

  ' <summary>
  ' Sets the MinWidth property.
  ' </summary>
  Public Shared Sub SetMinWidth(ByVal element As DependencyObject, ByVal value As Double)

    element.SetValue(MinWidthProperty, value)

  End Sub

  ' <summary>
  ' Gets the Delay property.
  ' </summary>
  Public Shared Function GetDelay(ByVal element As DependencyObject) As Integer

    ' Stored in milliseconds by analogy with DisplayDuration; no method of this class reads it.
    Return CInt(element.GetValue(DelayProperty))

  End Function

  ' <summary>
  ' Sets the Delay property.
  ' </summary>
  Public Shared Sub SetDelay(ByVal element As DependencyObject, ByVal value As Integer)

    element.SetValue(DelayProperty, value)

  End Sub

  ''' <summary>
  ''' Copies every new DisplayDuration into ToolTipService.InitialShowDelay, so WPF waits that many
  ''' milliseconds before raising ToolTipOpening. For example, a value of 500 means a 500 ms hover
  ''' delay.
  ''' </summary>
  Public Shared Sub OnDisplayDurationChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
    If sender Is Nothing Then Exit Sub
    ' A DisplayDuration value is always a boxed Integer, so this check only guards against unusual
    ' callers.
    If Not e.NewValue Is Nothing Then
      sender.SetValue(ToolTipService.InitialShowDelayProperty, e.NewValue)
    End If
  End Sub


  ' <summary>
  ' Gets the DisplayDuration property.
  ' </summary>
  Public Shared Function GetDisplayDuration(ByVal element As DependencyObject) As Integer

    Return CInt(element.GetValue(DisplayDurationProperty))

  End Function

  ' <summary>
  ' Sets the DisplayDuration property.
  ' </summary>
  Public Shared Sub SetDisplayDuration(ByVal element As DependencyObject, ByVal value As Integer)

    ' Writing InitialShowDelay first keeps it in step even when DisplayDuration already holds this
    ' value, because the change callback only fires when the value actually changes.
    element.SetValue(ToolTipService.InitialShowDelayProperty, value)
    element.SetValue(DisplayDurationProperty, value)

  End Sub

  ' <summary>
  ' Gets the IsCalloutPanel property.
  ' </summary>
  Public Shared Function GetIsCalloutPanel(ByVal element As DependencyObject) As Boolean

    ' DirectCast is enough because the registered type is Boolean, so the stored value is always a
    ' boxed Boolean.
    Return DirectCast(element.GetValue(IsCalloutPanelProperty), Boolean)

  End Function

  ' <summary>
  ' Sets the IsCalloutPanel property.
  ' </summary>
  Public Shared Sub SetIsCalloutPanel(ByVal element As DependencyObject, ByVal value As Boolean)

    element.SetValue(IsCalloutPanelProperty, value)

  End Sub


  ''' <summary>
  ''' Left empty, so a VisibilityControled change after load takes effect only at the next Loaded
  ''' event or when the next panel is built.
  ''' </summary>
  Public Shared Sub OnVisibilityControledChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)


  End Sub


  ' <summary>
  ' Gets the VisibilityControled property.
  ' </summary>
  Public Shared Function GetVisibilityControled(ByVal element As DependencyObject) As Boolean

    Return CBool(element.GetValue(VisibilityControledProperty))

  End Function

  ' <summary>
  ' Sets the VisibilityControled property.
  ' </summary>
  Public Shared Sub SetVisibilityControled(ByVal element As DependencyObject, ByVal value As Boolean)

    element.SetValue(VisibilityControledProperty, value)
  End Sub
  ''' <summary>
  ''' Disposes the first AdorningPanel that the current page's adorner layer holds for Element.
  ''' </summary>
  Public Sub RemoveAdornedPanelFromElement(ByVal Element As FrameworkElement)
    Dim layer As AdornerLayer = AdornerLayer.GetAdornerLayer(ShellPage.CurrentPage)

    ' When no adorner decorator is above the page, there is nothing to remove.
    If layer Is Nothing Then Exit Sub


    ' GetAdorners returns Nothing, not an empty array, when the element has no adorners in this
    ' layer.
    Dim adornerList() As Adorner = layer.GetAdorners(Element)

    If adornerList Is Nothing Then Exit Sub
    ' Only the first AdorningPanel is taken, so if several are present the others stay in place.
    Dim adp As AdorningPanel = adornerList.OfType(Of AdorningPanel).FirstOrDefault
    ' The panel's AdorningElement is compared with Element by hash code before the panel is
    ' disposed.
    If adp IsNot Nothing AndAlso adp.AdorningElement.GetHashCode = Element.GetHashCode Then
      adp.Dispose()

    End If

  End Sub


End Class
