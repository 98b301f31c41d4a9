Imports System.Data
Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain
    Public Class DoctorBLL
        ''' <summary>
        ''' The doctor of that code: SalutAlias and Doc_Name; no row for an unknown code.
        ''' </summary>
        Public Function GetDoctorInfoList(ByVal doCode As String, ByVal docName As String) As DataTable
            Return New ClassDbFunctions().GetDataTable("SELECT do_code, salutalias, doc_name FROM doctors WHERE do_code = @p0", doCode)
        End Function
    End Class
End Namespace
