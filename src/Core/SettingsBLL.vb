Imports Cylaza.Mediware.CAS.Domain

Namespace Cylaza.Mediware.CAS.Core

    Public Class SettingsBLL

        Public Function GetHospitalSettings() As HospitalSettingsDto
            ' Reads the first row of hospital_settings, which must hold at least one row, because
            ' Rows(0) throws on an empty table.
            Dim row As DataRow = GetTable("SELECT hospital_decimal, enable_invgst_request FROM hospital_settings").Rows(0)
            Return New HospitalSettingsDto With {.HospitalDecimal = CInt(row("hospital_decimal")), .EnableInvgstRequest = CBool(row("enable_invgst_request"))}
        End Function

        Public Function GetDoctorSettings(ByVal doctorCode As String) As DoctorSettingsDto
            Dim settings As New DoctorSettingsDto
            ' With no row for the doctor, or a NULL flag, GetValue returns Nothing and the DTO
            ' keeps its default N.
            Dim mandatory As Object = GetValue("SELECT diag_mandatory FROM doctor_settings WHERE do_code = @p0", doctorCode)
            If mandatory IsNot Nothing Then settings.DoctorDiagMandatory = CStr(mandatory)
            Return settings
        End Function

    End Class

End Namespace
