Namespace Cylaza.Mediware.CAS.Domain

    Public Class OpConsultDto
        Public Property OpnKey As Integer
        Public Property VisitSlNo As String
        Public Property PatientNo As String
        Public Property DoctorCode As String
        Public Property VisitDate As Date
        Public Property Priority As String
        ''' <summary>
        ''' Empty by default, so a visit without a consultation carries an empty comment rather than
        ''' Nothing.
        ''' </summary>
        Public Property DoctorsComment As String = ""
        Public Property UserCode As String
    End Class

End Namespace
