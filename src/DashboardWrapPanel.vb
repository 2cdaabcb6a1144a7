' Lays children left to right, wrapping to a new row when the next child would pass the width, and
' in arrange stacks each child under the earlier ones at the same column position using a running
' height per column. The column array is sized from the count MeasureOverride leaves in
' _ColumnCount. Measure must therefore run before arrange, as WPF layout does, for that count to
' match the current children.
Imports System.Windows

Public Class DashboardWrapPanel
    Inherits Controls.Panel


    ''' <summary>
    ''' Left by MeasureOverride as the number of first-row children when the layout wraps, or the
    ''' last child's index when it does not; -1 with no children.
    ''' </summary>
    Private _ColumnCount As Integer

    Protected Overrides Function MeasureOverride(ByVal AvailableSize As Size) As Size
        Dim X As Double = 0.0R
        Dim Y As Double = 0.0R
        Dim ThisRowHeight As Double = 0.0R

        Dim RowFull As Boolean = False

        _ColumnCount = -1

        ' Measure each child passing an infinite size for the constraint.
        For Each child As UIElement In Me.Children
            ' Infinite room yields each child's natural size for the row tests.
            child.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))

            'Determines the content column count passed to Arrange()
            If RowFull = False Then _ColumnCount += 1

            If (X + child.DesiredSize.Width > AvailableSize.Width) Then
                Y += ThisRowHeight

                X = 0

                ThisRowHeight = 0

                RowFull = True
            End If


            X += child.DesiredSize.Width

            If child.DesiredSize.Height > ThisRowHeight Then ThisRowHeight = child.DesiredSize.Height

        Next child

        Y += ThisRowHeight

        Dim result As Size
        ' Finite available sizes are returned unchanged; the measured extent is used only for an
        ' infinite one.
        result.Width = IIf(Double.IsPositiveInfinity(AvailableSize.Width), X, AvailableSize.Width)
        result.Height = IIf(Double.IsPositiveInfinity(AvailableSize.Height), Y, AvailableSize.Height)
        Return result
    End Function

    Protected Overrides Function ArrangeOverride(ByVal FinalSize As Size) As Size
        If Me.Children Is Nothing OrElse Me.Children.Count = 0 Then Return FinalSize

        Dim X As Double = 0.0R
        Dim Y As Double = 0.0R
        Dim ThisRowHeight As Double = 0.0R

        ' Holds _ColumnCount + 1 slots, which is one spare beyond the first row's columns when the
        ' layout wraps.
        Dim ColumnHeight(_ColumnCount) As Double


        'Incremented when new child is added to column array
        Dim ColumnIndex As Integer = 0

        For Each child As UIElement In Me.Children
            If (X + child.DesiredSize.Width > FinalSize.Width) Then
                Y += ThisRowHeight

                X = 0
                ThisRowHeight = 0

                'Reset Column count for new row
                ColumnIndex = 0
            End If

            ' A later row can hold more children than the first, for example after narrow children
            ' or a wider final size. The array therefore grows on demand, and Preserve keeps the
            ' earlier column heights.
            If ColumnIndex > ColumnHeight.GetUpperBound(0) Then ReDim Preserve ColumnHeight(ColumnIndex)
            ' Y is the column's running height, not the row's: with first-row heights 30 and 50,
            ' the next row's first child lands at Y 30.
            child.Arrange(New Rect(X, ColumnHeight(ColumnIndex), child.DesiredSize.Width, child.DesiredSize.Height))

            ColumnHeight(ColumnIndex) += child.DesiredSize.Height

            X += child.DesiredSize.Width

            ColumnIndex += 1
        Next child

        Return FinalSize
    End Function

End Class
