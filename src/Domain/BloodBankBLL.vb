Imports System.Data
Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain
    Public Class BloodBankBLL
        ''' <summary>
        ''' The blood group of that code: BGC_Code and BGC_Alias.
        ''' </summary>
        Public Function GetBloodGroups(ByVal bgAlias As String, ByVal bgCode As String) As DataTable
            Return New ClassDbFunctions().GetDataTable("SELECT bgc_code, bgc_alias FROM blood_groups WHERE bgc_code = @p0", bgCode)
        End Function
    End Class
End Namespace
