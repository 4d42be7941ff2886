Imports Cylaza.Mediware.CAS.Domain

Namespace Cylaza.Mediware.CAS.Core

    Public Class OpConsultBLL

        ''' <summary>
        ''' Without a consultation row, the DTO comes back with OpnKey 0 and an empty
        ''' DoctorsComment; only the first row is read.
        ''' </summary>
        Public Function GetOpConsultation(ByVal visitNo As String, ByVal patientNo As String, ByVal doctorCode As String, ByVal ipFlag As String) As OpConsultDto
            Dim consult As New OpConsultDto
            Dim dt As DataTable = GetTable("SELECT opn_key, doctors_comment FROM op_consult WHERE visit_no = @p0 AND pt_no = @p1 AND do_code = @p2", visitNo, patientNo, doctorCode)
            If dt.Rows.Count > 0 Then
                consult.OpnKey = CInt(dt.Rows(0)("opn_key"))
                consult.DoctorsComment = CStr(dt.Rows(0)("doctors_comment"))
            End If
            Return consult
        End Function

        ' False for a closed visit or a closed consultation.
        Public Function IsEditable(ByVal visitNo As String, ByVal patientNo As String, ByVal doctorCode As String) As Boolean
            ' The LEFT JOIN and COALESCE count a visit with no consultation yet as open. An
            ' unknown visit gives Nothing, which CBool turns into False, and so does a NULL closed
            ' flag on the visit.
            Return CBool(GetValue("SELECT v.closed = 'N' AND COALESCE(c.closed, 'N') = 'N' FROM visit v LEFT JOIN op_consult c USING (visit_no, pt_no, do_code) " &
                                  "WHERE v.visit_no = @p0 AND v.pt_no = @p1 AND v.do_code = @p2", visitNo, patientNo, doctorCode))
        End Function

    End Class

    Public Class DiagnosisBLL

        ''' <summary>
        ''' Returns every diagnosis code and level of the consultation, filtered by patient and key
        ''' only.
        ''' </summary>
        Public Function LoadDiagnosis(ByVal patientNo As String, ByVal opnKey As Integer, ByVal icdCode As String, ByVal icdType As String) As DataTable
            Return GetTable("SELECT icd_code AS ICD_CODE, icd_level AS ICD_LEVEL FROM diagnosis WHERE pt_no = @p0 AND opn_key = @p1", patientNo, opnKey)
        End Function

    End Class

End Namespace
