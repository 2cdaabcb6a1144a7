' Imports framework namespaces for the FakeFamily class, which declares no members here.
Imports Tormevo.Framework.Base
Imports Tormevo.Framework

Public Class FakeFamily

End Class
