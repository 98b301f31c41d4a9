Imports System.Data
Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain
    Public Class SettingsBLL
        ''' <summary>
        ''' The doctor's settings; an empty label where none is set.
        ''' </summary>
        Public Function GetDoctorSettings(ByVal doCode As String) As DoctorSettingsDto
            Dim settings As New DoctorSettingsDto
            ' With no settings row the label keeps the DTO's default ""; a NULL column also gives
            ' "", since DBNull's ToString returns an empty string. Only the first row is read.
            Dim table As DataTable = New ClassDbFunctions().GetDataTable("SELECT default_doc_label FROM doctor_settings WHERE do_code = @p0", doCode)
            If table.Rows.Count > 0 Then settings.DefaultDocLabel = table.Rows(0)("default_doc_label").ToString()
            Return settings
        End Function
    End Class
End Namespace
