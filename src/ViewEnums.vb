''' <summary>
''' Defines the enumerations the views use for accordion selection, adorner alignment and placement,
''' reveal direction, masked input, slider expansion and scheduling slots, plus a generic delegate
''' for unregistering handlers. Every enum member has an explicit value, and each enum starts at
''' zero.
''' </summary>
Public Enum AccordionSelectionMode
    One = 0
    OneOrMore = 1
    ZeroOrOne = 2
    ZeroOrMore = 3
End Enum

Public Enum AddBindingUpdateTriggers
    DirectlyToSource = 0
End Enum

Public Enum AdornedHorizontalAlignments
    LeftDocked = 0
    Left = 1
    Right = 2
    RightDocked = 3
End Enum

Public Enum AdornedVerticalAlignments
    TopDocked = 0
    Top = 1
    Bottom = 2
    BottomDocked = 3
End Enum

Public Enum AdornerPlacement
    Inside = 0
    Outside = 1
End Enum

Public Enum DetailsDockPosition
    None = 0
    Floating = 1
    Bottom = 2
End Enum

Public Enum HorizontalRevealMode
    None = 0
    FromLeftToRight = 1
    FromRightToLeft = 2
    FromCenterToEdge = 3
End Enum

''' <summary>
''' Backed by Byte instead of Integer, so a value fits in one byte: Male is 0 and Female is 1.
''' </summary>
Public Enum IdentityControlGender As Byte
    Male = 0
    Female = 1
End Enum

Public Enum MaskedTextMask
    Int = 0
    Dbl = 1
End Enum

''' <summary>
''' Members are numbered 0 through 20 without gaps, grouped by primary direction, with Not variants
''' last.
''' </summary>
Public Enum MultiSelectSliderExpandDirections
    All = 0
    Right = 1
    RightAndUp = 2
    RightAndDown = 3
    RightAndLeft = 4
    Left = 5
    LeftAndUp = 6
    LeftAndDown = 7
    LeftAndRight = 8
    Up = 9
    UpAndDown = 10
    UpAndLeft = 11
    UpAndRight = 12
    Down = 13
    DownAndUp = 14
    DownAndRight = 15
    DownAndLeft = 16
    NotRight = 17
    NotLeft = 18
    NotUp = 19
    NotDown = 20
End Enum

Public Enum SlotTypes
    BlockedTime = 0
    Available = 1
    Full = 2
    Pending = 3
    EventTime = 4
    Overbooking = 5
End Enum

''' <summary>
''' H is constrained to reference types; the delegate receives the handler instance to detach.
''' </summary>
Public Delegate Sub UnregisterDelegate(Of H As Class)(eventHandler As H)

Public Enum VerticalRevealMode
    None = 0
    FromTopToBottom = 1
    FromBottomToTop = 2
    FromCenterToEdge = 3
End Enum
