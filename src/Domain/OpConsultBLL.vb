Imports System.Data
Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain
    Public Class OpConsultBLL
        ''' <summary>
        ''' The OP consultation of the patient's visit with that doctor; key 0 and no diagnosis
        ''' where there is none.
        ''' </summary>
        Public Function GetOpConsultation(ByVal ipNo As Integer, ByVal ptNo As String, ByVal doCode As String, ByVal status As String) As OpConsultDto
            Dim consultation As New OpConsultDto
            Dim table As DataTable = New ClassDbFunctions().GetDataTable("SELECT opn_key, other_diagnosis FROM op_consultations " &
                                                                        "WHERE ip_no = @p0 AND pt_no = @p1 AND do_code = @p2", ipNo, ptNo, doCode)
            If table.Rows.Count > 0 Then
                consultation.OpnKey = CInt(table.Rows(0)("opn_key"))
                consultation.OtherDiagnosis = table.Rows(0)("other_diagnosis").ToString()
            End If
            Return consultation
        End Function
    End Class
End Namespace
