Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports Tormevo.Model
Imports Microsoft.Practices.Composite.Presentation.Commands
Imports Microsoft.Practices.Composite.Regions
Imports Microsoft.Practices.Composite.Presentation.Regions
Imports Microsoft.Practices.Composite.Events
Imports Microsoft.Practices.Composite.Logging
Imports Microsoft.Practices.Composite.Modularity
Imports System.Windows.Media.Animation
Imports System.Windows.Controls
Imports Tormevo.Framework.Validation

''' <summary>
''' A StackPanel of Expanders in which the one open section is stretched to fill the height left
''' by the closed headers.
''' </summary>
Public Class Accordion
    Inherits StackPanel


#Region "Public Constructor"
    Public Sub New()
    End Sub
    Shared Sub New()
        DefaultStyleKeyProperty.OverrideMetadata(GetType(Accordion), New FrameworkPropertyMetadata(GetType(Accordion)))
    End Sub

#End Region


#Region "Protected Methods"
    Protected Overrides Sub OnInitialized(e As EventArgs)
        MyBase.OnInitialized(e)

        ' Handlers are attached only to the children present at initialization. Every direct
        ' child must be an Expander, or AddHandler fails on Nothing.
        InitializeAccordion()
        AddHandler Loaded, AddressOf OnControlLoaded

    End Sub

    Protected Sub InitializeAccordion()
        For Each es In Me.Children
            Dim ex = TryCast(es, Expander)
            AddHandler ex.Expanded, AddressOf SelectedExpander_Expanded
        Next
    End Sub

    Private Sub OnControlLoaded(sender As Object, e As RoutedEventArgs)
        If Me.Children.Count > 0 Then
            ' The first child is opened on load and must be an Expander.
            Dim ex = TryCast(Me.Children(0), Expander)
            ex.IsExpanded = True
        End If
        ' Sizing is skipped before load, so a fresh measure pass is forced once loaded.
        Me.InvalidateMeasure()

    End Sub

    Private Sub SelectedExpander_Expanded(sender As Object, e As RoutedEventArgs)

        ' A different section is now open, so its height must be recalculated.
        Me.InvalidateMeasure()

    End Sub

    ' Sets the height of expanded Expander and verifies the total
    ' height is not greater than control's height.
    Protected Overrides Function MeasureOverride(constraint As Windows.Size) As Windows.Size
        ' The base result is ignored. The panel always reports the full constraint, so it
        ' needs a finite height from its parent.
        MyBase.MeasureOverride(constraint)

        ' Do not continue if not loaded yet
        If (Me.IsLoaded = False) Then
            ' Children have no ActualHeight before load, so no sizing is done yet.
            Return constraint
        End If

        ' Get the selected (expanded) Expander
        Dim ExpandedExpander As Expander = Me.Children.OfType(Of Expander).FirstOrDefault(Function(item) item.IsExpanded)

        ' If no Expander is expanded, expand the first one
        If (ExpandedExpander Is Nothing) Then
            If (Me.Children.OfType(Of Expander).Count() > 0) Then
                ' Opening a section raises Expanded, which invalidates measure again. The
                ' sizing happens on that next pass.
                Me.Children.OfType(Of Expander).ToList()(0).IsExpanded = True
            End If
            Return constraint
        End If

        Dim ExpandSite As ContentPresenter = Nothing

        ' Only calculate the height of closed expander once
        If Not m_ClosedExpanderHeight.HasValue Then
            ' The closed height is taken from the first child that is not open, using the
            ' height from an earlier layout pass.
            Dim closedExpander As Expander = (From _C In Children.Cast(Of Object)() Where Not TryCast(_C, Expander).IsExpanded Select TryCast(_C, Expander)).FirstOrDefault()
            ' With no closed child there is nothing to cache, so sizing is skipped until one
            ' exists.
            If closedExpander Is Nothing Then
                Return constraint
            End If
            m_ClosedExpanderHeight = closedExpander.ActualHeight
        End If

        ' Get the number of children
        Dim childCount As Integer = Me.Children.Count

        ' If there is a selected Expander
        If ExpandedExpander.IsExpanded = True Then
            ' Get the content placeholder of the selected Expander
            ExpandSite = TryCast(ExpandedExpander.Template.FindName("ExpandSite", ExpandedExpander), ContentPresenter)
            ' Room is reserved for childCount + 1 closed-header heights. For example, 600 − 30
            ' × (5 + 1) = 420.
            If (ExpandSite IsNot Nothing) Then
                ' Calculate the ExpandSite.Height
                Dim newHeight As Double = constraint.Height - (m_ClosedExpanderHeight.Value * (childCount + 1))

                ' Set the height of ExpandSite
                If newHeight > 0 Then
                    ' A zero or negative result leaves the previous ExpandSite height
                    ' unchanged.
                    ExpandSite.Height = newHeight
                End If
            End If
        End If

        Return constraint
    End Function

#End Region

#Region "Private Members"
    ''' <summary>
    ''' Set once and never reset, so later header size changes are not picked up.
    ''' </summary>
    Private m_ClosedExpanderHeight As Double?

#End Region

End Class
