Namespace Cylaza.Mediware.CAS.Core

    Public Class InvestigationBLL

        ' Y when the billing desk has billed the procedure of the package for the visit, else N.
        Public Function CheckItemBilling(ByVal procedureCode As String, ByVal doctorCode As String, ByVal patientNo As String, ByVal visitNo As String,
                                         ByVal packageCode As String, ByVal billNo As String, ByVal itemSlno As Integer) As String
            Return If(GetValue("SELECT 1 FROM bill_item WHERE pd_code = @p0 AND do_code = @p1 AND pt_no = @p2 AND visit_no = @p3 AND pk_code = @p4",
                               procedureCode, doctorCode, patientNo, visitNo, packageCode) Is Nothing, "N", "Y")
        End Function

        Public Function GetCustomer(ByVal visitNo As String, ByVal patientNo As String, ByVal doctorCode As String) As String
            Return CStr(GetValue("SELECT customer_code FROM visit WHERE visit_no = @p0 AND pt_no = @p1 AND do_code = @p2", visitNo, patientNo, doctorCode))
        End Function

        ' A: the amount is over the patient's credit limit with the customer; B: that limit has expired on the date; else N.
        Public Function GetPatientCreditLimit(ByVal patientNo As String, ByVal customerCode As String, ByVal onDate As Date, ByVal amount As String) As String
            Dim dt As DataTable = GetTable("SELECT credit_limit, valid_to FROM patient_credit WHERE pt_no = @p0 AND customer_code = @p1", patientNo, customerCode)
            If dt.Rows.Count = 0 Then Return "N"
            If CDbl(amount) > CDbl(dt.Rows(0)("credit_limit")) Then Return "A"
            If CDate(dt.Rows(0)("valid_to")) < onDate Then Return "B"
            Return "N"
        End Function

    End Class

End Namespace
