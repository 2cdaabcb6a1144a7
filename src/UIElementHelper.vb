Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Media


Public Class UIElementHelper

    ''' <summary>
    ''' Utility function to find the top level view grid given some "startElement".
    ''' "StartElement" may be whatever UI element you want, and the function will walk UP the visual tree to find the desired parent element.
    ''' Example, if the "startElement" is a check box, it will start with that and check "is the checkbox the desired parent element ?"
    '''    If YES, return it.
    '''    If NO, then get its visual parent for the check ("is this checkbox parent the desired parent element ?")
    ''' Continue on moving up the visual tree until the desired parent is found OR until the visual tree has been climbed and no parent is found.
    '''  Note, the loop does still include check on "Is this a ViewBase" to stop climbing the tree, otherwise the new UI will walk all the way up the tree to the Application
    '''    which wouldn't be helpful (as the intent of calling the function is to find the immediate visual parent).
    ''' </summary>
    Public Shared Function GetTopLevelViewGrid(ByVal passedStartElement As DependencyObject) As Grid

        ' A null start returns Nothing, so AddToTopLevelViewGrid reports False instead of
        ' throwing.
        If passedStartElement Is Nothing Then Return Nothing

        Dim theGrid As Grid = Nothing
        Dim currentElement As DependencyObject = Nothing

        currentElement = passedStartElement

        'Walk UP the visual tree UNTIL the control named "ShellFrameGrid" is found. 
        While currentElement IsNot Nothing
            ' Only an exact Grid matches; a class derived from Grid is passed over even if
            ' named ShellFrameGrid.
            If currentElement.GetType Is GetType(Grid) Then
                ' Every Grid passed is kept, so if ShellFrameGrid is never reached, the last
                ' Grid seen is returned rather than Nothing.
                theGrid = CType(currentElement, Grid)
                If (theGrid.Name = "ShellFrameGrid") Then
                    Exit While
                End If
            End If

            currentElement = VisualTreeHelper.GetParent(currentElement)
            If currentElement IsNot Nothing Then
                ' The walk ends without examining a parent whose direct base type is ViewBase;
                ' indirect subclasses do not stop it.
                If currentElement.GetType.BaseType Is GetType(ViewBase) Then
                    Exit While
                End If
            End If
        End While
        Return theGrid
    End Function

    ''' <summary>
    ''' Given some "startElement", find the "Shell", and put "popupControl" on the shell.
    '''   This is a 2 step process.
    '''     A.  Find the Shell (Shell...Grid?)
    '''     B.  If found, check that the popupControl does NOT already exist (stops an Add from throwing an error).
    '''         this is a boolean flag to simplify the results, either OK = Found it and added it, or NOT OK, didn't find the shell.
    ''' </summary>
    Public Shared Function AddToTopLevelViewGrid(ByVal passedStartElement As DependencyObject, ByVal popupControl As UIElement) As Boolean

        Dim myGrid As Grid = GetTopLevelViewGrid(passedStartElement)

        If myGrid Is Nothing Then Return False

        If Not myGrid.Children.Contains(popupControl) Then
            myGrid.Children.Add(popupControl)
        End If
        ' True is returned whether the control was added now or was already a child.
        Return True
    End Function

    ''' <summary>
    ''' Takes a panel that AddToTopLevelViewGrid placed back out of the grid, with its bindings cleared.
    ''' </summary>
    Public Shared Sub RemoveFromTopLevelViewGrid(ByVal element As FrameworkElement)
        BindingOperations.ClearAllBindings(element)
        Dim parentPanel As Panel = TryCast(element.Parent, Panel)
        If Not parentPanel Is Nothing Then
            parentPanel.Children.Remove(element)
        End If
    End Sub

End Class
