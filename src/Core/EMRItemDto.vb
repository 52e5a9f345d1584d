Namespace Cylaza.Mediware.CAS.Core

    Public Class EMRItemDto

        Public Enum EMRItemType
            None = 0
        End Enum
        ''' <summary>
        ''' Values don't follow period length (Hours = 3 comes after Weeks = 2), so they can't order
        ''' periods; 0 is no member.
        ''' </summary>
        Public Enum PeriodTypes
            Days = 1
            Weeks = 2
            Hours = 3
            Months = 4
            Years = 5
        End Enum

        Public Property Description As String

        Public Property EdnRepKey As String

        ''' <summary>
        ''' Typed Object, not EMRItemType, so it accepts any value.
        ''' </summary>
        Public Property ItemType As Object

        Public Property SerialNo As Long

        Public Property SortOrder As Long

        Public Property UserCode As Object

    End Class

End Namespace
