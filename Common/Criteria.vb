Namespace Criteria
    Public Class DashboardCriteria
        Property IncludeAllCategory As Boolean
        Property FilterForSecurity As Boolean
        Property UserId As Integer?
    End Class

    Public Class CustomerCriteria
        ''' <summary>
        ''' GetCustomers treats Nothing or an empty Name as no name filter; otherwise it applies a
        ''' case-sensitive substring match.
        ''' </summary>
        Property Name As String
        ''' <summary>
        ''' A GroupId of 0, the default, means no group filter.
        ''' </summary>
        Property GroupId As Integer
    End Class

    Public Class OptionCriteria
        Property OptionKey As String
        Property UserId As Integer
    End Class

    Public Class DepartmentCriteria
        Property IncludeBlankItemFirst As Boolean
    End Class

    Public Class InstrumentCriteria
        Property IncludeBlankItemFirst As Boolean
    End Class
End Namespace
