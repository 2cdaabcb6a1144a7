Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Linq
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation

''' <summary>
''' A panel that divides incoming elements into uniformly sized rows/columns
''' </summary>
Public Class UniformConstrainingStackPanel
    Inherits Panel

    Public Sub New()
        ' Arrange returns early until the panel is loaded, and Loaded comes after the first layout
        ' pass, so the children are arranged once it is loaded.
        AddHandler Loaded, Sub() InvalidateArrange()
    End Sub
#Region " Dependency Properties "
    ''' <summary>
    ''' Only AffectsArrange: measuring does not depend on orientation, so a change re-runs arrange
    ''' alone.
    ''' </summary>
    Public Shared ReadOnly OrientationProperty As DependencyProperty = DependencyProperty.Register("Orientation",
                                                                                           GetType(Orientation),
                                                                                           GetType(UniformConstrainingStackPanel),
                                                                                           New FrameworkPropertyMetadata(Orientation.Horizontal,
                                                                                                                         FrameworkPropertyMetadataOptions.AffectsArrange))
#End Region

#Region " Properties "
    ''' <summary>
    ''' Returns the number of visible child elements
    ''' </summary>
    ''' <returns>Number of child elements that are visible</returns>
    Public ReadOnly Property VisibleCount As Integer
        Get
            ' Only Visibility.Visible counts; Hidden and Collapsed children are both left out.
            Return Me.Children.OfType(Of UIElement)().Where(Function(_UIElement) _UIElement.Visibility = Visibility.Visible).Count
        End Get
    End Property

    ''' <summary>
    ''' Returns the enumeration of visible child elements
    ''' </summary>
    ''' <returns>enumeration of the visible child elements</returns>
    Public ReadOnly Property VisibleChildren() As IList(Of UIElement)
        Get
            ' Builds a new list on each read, so every loop over it filters the children again.
            Return Me.Children.OfType(Of UIElement)().Where(Function(_UIElement) _UIElement.Visibility = Visibility.Visible).ToList
        End Get
    End Property
#End Region

#Region " Standard Properties "
    ''' <summary>
    ''' Gets or sets the orientation in which the panel's child elements
    ''' should be divided
    ''' </summary>
    Public Property Orientation As Orientation
        Get
            Return CType(GetValue(OrientationProperty), Orientation)
        End Get
        Set(ByVal value As Orientation)
            SetValue(OrientationProperty, value)
        End Set
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' Measure child elements using the availbleSize provided
    ''' </summary>
    ''' <param name="availableSize"></param>
    ''' <returns></returns>
    Protected Overrides Function MeasureOverride(ByVal availableSize As Size) As Size
        ' Children are first measured against the whole available size.
        For Each _slot As UIElement In Me.VisibleChildren
            _slot.Measure(availableSize)
        Next
        ' The base returns the FrameworkElement default, so the panel asks for no size of its own
        ' and takes what its parent gives.
        Return MyBase.MeasureOverride(availableSize)
    End Function

    ''' <summary>
    ''' Arranges the panel's child elements.
    ''' </summary>
    ''' <param name="finalSize">The size within which the elements should be arranged.</param>
    ''' <returns>The actual arrangement size.</returns>
    Protected Overrides Function ArrangeOverride(ByVal finalSize As Size) As Size
        MyBase.ArrangeOverride(finalSize)

        ' Before Loaded, or with no visible children, nothing is arranged. Returning here also
        ' keeps the divisions below from dividing by zero.
        If Not (IsLoaded) Or Me.VisibleChildren.Count = 0 Then
            Return finalSize
        End If

        ' determine the size we want to pass to each indivisual child element
        Dim arrangeSize As New Size

        ' based upon the orientation and the final size, determine the length/width
        ' of each slot within the container and apply that constraint to the
        ' child element that eventually will be arranged at that location
        Select Case Me.Orientation
            Case Controls.Orientation.Horizontal
                arrangeSize.Height = finalSize.Height
                ' A width of 900 with 3 visible children gives 300-wide slots; hidden and
                ' collapsed children get no slot.
                arrangeSize.Width = finalSize.Width / Me.VisibleChildren.Count
            Case Controls.Orientation.Vertical
                arrangeSize.Width = finalSize.Width
                arrangeSize.Height = finalSize.Height / Me.VisibleChildren.Count
        End Select

        ' apply the Container constraint to each child element
        For Each _slot As UIElement In Me.VisibleChildren
            ' Re-measures against the slot size, so each child's DesiredSize fits its slot before
            ' Arrange.
            _slot.Measure(arrangeSize)
        Next

        ' create a model for showing incremental slot locations during arrange
        Dim slotPosition As New Point(0, 0)

        ' used to keep track of the index of the child element being arranged
        Dim index As Integer = 0

        ' loop through each element starting with the first and arrange them
        For Each _slot As UIElement In Me.VisibleChildren

            ' calc the current slot locations
            Select Case Me.Orientation
                Case Controls.Orientation.Horizontal
                    ' Slots are laid end to end: index 2 with 300-wide slots starts at X = 600.
                    slotPosition.X = (index * arrangeSize.Width)
                Case Controls.Orientation.Vertical
                    slotPosition.Y = (index * arrangeSize.Height)
            End Select

            ' perform the arrange using a Rect for the new child element
            _slot.Arrange(New Rect(slotPosition.X,
                                   slotPosition.Y,
                                   arrangeSize.Width,
                                   arrangeSize.Height))

            ' increment our current index
            index += 1
        Next

        ' The panel always claims the full size it was given.
        Return finalSize
    End Function

#End Region
End Class
