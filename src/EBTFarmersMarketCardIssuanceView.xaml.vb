' Declares a view that inherits ViewBase unchanged and adds no members.
Imports System.Windows.Controls

Public Class EBTFarmersMarketCardIssuanceView
    Inherits ViewBase
End Class
