Namespace Cylaza.Mediware.CAS.Domain

    Public Class VisitDto
        ''' <summary>
        ''' These empty defaults make an unknown visit read as uninsured with no scheme.
        ''' </summary>
        Public Property InsuranceNo As String = ""
        Public Property SchemeCode As String = ""
    End Class

    Public Class InsuranceDto
        Public Property MaxLimit_OP As Decimal
    End Class

End Namespace
