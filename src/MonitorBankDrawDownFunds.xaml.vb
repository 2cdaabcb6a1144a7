''' <summary>
''' Friend class, visible only within its own assembly, declaring no members.
''' </summary>
Friend Class MonitorBankDrawDownFunds

End Class
