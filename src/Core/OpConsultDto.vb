Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>
    ''' An OP consultation: its key (0 where there is none) and its diagnosis.
    ''' </summary>
    Public Class OpConsultDto
        Public Property OpnKey As Integer
        Public Property OtherDiagnosis As String = ""
    End Class
End Namespace
