Imports Cylaza.Mediware.CAS.Domain

Namespace Cylaza.Mediware.CAS.Core

    Public Class VisitBLL

        Public Function GetVisit(ByVal visitNo As String, ByVal patientNo As String, ByVal doctorCode As String, ByVal visitType As String) As VisitDto
            Dim visit As New VisitDto
            Dim dt As DataTable = GetTable("SELECT insurance_no, scheme_code FROM visit WHERE visit_no = @p0 AND pt_no = @p1 AND do_code = @p2", visitNo, patientNo, doctorCode)
            ' An unknown visit leaves both fields empty, so callers see it as uninsured with no
            ' scheme, the same as a plain visit.
            If dt.Rows.Count > 0 Then
                visit.InsuranceNo = CStr(dt.Rows(0)("insurance_no"))
                visit.SchemeCode = CStr(dt.Rows(0)("scheme_code"))
            End If
            Return visit
        End Function

    End Class

    Public Class InsuranceBLL

        Public Function GetInsurancesByInsSlNo(ByVal insuranceNo As String) As InsuranceDto
            Dim limit As Object = GetValue("SELECT max_limit_op FROM insurance WHERE ins_slno = @p0", insuranceNo)
            ' A missing insurance row and a NULL limit both give 0, because GetValue maps NULL to
            ' Nothing.
            Return New InsuranceDto With {.MaxLimit_OP = If(limit Is Nothing, 0D, CDec(limit))}
        End Function

    End Class

End Namespace
