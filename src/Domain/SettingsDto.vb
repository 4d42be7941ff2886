Namespace Cylaza.Mediware.CAS.Domain

    Public Class HospitalSettingsDto
        Public Property HospitalDecimal As Integer
        Public Property EnableInvgstRequest As Boolean
    End Class

    Public Class DoctorSettingsDto
        ''' <summary>
        ''' Stays N when the doctor has no settings row, since GetDoctorSettings overwrites it only
        ''' on a hit.
        ''' </summary>
        Public Property DoctorDiagMandatory As String = "N"
    End Class

End Namespace
