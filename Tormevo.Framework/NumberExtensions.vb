Imports System.Runtime.CompilerServices

Namespace Tormevo.Framework

    ''' <summary>
    ''' Number helpers of the layout code.
    ''' </summary>
    Public Module NumberExtensions

        ''' <summary>True for a number that is neither NaN nor infinite.</summary>
        <Extension()>
        Public Function IsRealNumber(value As Double) As Boolean
            Return Not Double.IsNaN(value) AndAlso Not Double.IsInfinity(value)
        End Function

        ''' <summary>True for a real number above 0.</summary>
        <Extension()>
        Public Function IsPositiveRealNumber(value As Double) As Boolean
            Return value.IsRealNumber() AndAlso value > 0
        End Function

    End Module

End Namespace
