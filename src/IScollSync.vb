' Defines a contract of read-write scroll values: a WPF Orientation, the viewport size, scrollable
' extents and both offsets.
Imports System.Windows.Controls

Public Interface IScollSync
    Property SyncOrientation As Orientation
    Property ViewPortSize As Double
    Property ScrollableWidth As Double
    Property ScrollableHeight As Double
    Property VerticalOffset As Double
    Property HorizonalOffset As Double
End Interface
