''' <summary>
''' Declares an empty public class that adds no state or behavior.
''' </summary>
Public Class IndividualDuplicateLinksView
End Class
