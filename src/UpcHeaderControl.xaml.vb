' Header control code-behind that declares no members of its own.
Option Strict On

Public Class UpcHeader

End Class
