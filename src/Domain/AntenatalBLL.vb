Imports System.Data
Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>
    ''' Antenatal visits with their notes, courses, obstetric remarks and previous pregnancies.
    ''' </summary>
    Public Class AntenatalBLL
        Private ReadOnly db As New ClassDbFunctions

        ''' <summary>
        ''' The patient's antenatal visits, latest first.
        ''' </summary>
        Public Function LoadAntenatalNotesDates(ByVal ptNo As String) As DataTable
            Return db.GetDataTable("SELECT ant_date, do_code, opn_key, ip_no FROM antenatal_notes WHERE pt_no = @p0 " &
                                   "ORDER BY ant_date DESC, opn_key DESC", ptNo)
        End Function

        ''' <summary>
        ''' The antenatal notes of the visits that match whichever of key (0: any), patient and
        ''' doctor ("": any) and date range (Date.MinValue: no bound) is given, latest first. The
        ''' type narrows nothing here.
        ''' </summary>
        Public Function LoadAntenatalNotes(ByVal key As Integer, ByVal ptNo As String, ByVal doCode As String,
                                           ByVal fromDate As Date, ByVal toDate As Date, ByVal type As String) As DataTable
            Return db.GetDataTable("SELECT * FROM antenatal_notes WHERE (@p0 = 0 OR opn_key = @p0) " &
                                   "AND (@p1::text = '' OR pt_no = @p1::text) AND (@p2::text = '' OR do_code = @p2::text) " &
                                   "AND (@p3::date IS NULL OR ant_date >= @p3::date) AND (@p4::date IS NULL OR ant_date <= @p4::date) " &
                                   "ORDER BY ant_date DESC, opn_key DESC", key, ptNo, doCode, fromDate, toDate)
        End Function

        ''' <summary>
        ''' The obstetric remarks of one visit, by date.
        ''' </summary>
        Public Function LoadObstetricsRemarks(ByVal key As Integer, ByVal ptNo As String, ByVal slNo As Integer) As DataTable
            Return db.GetDataTable("SELECT * FROM obstetric_remarks WHERE opn_key = @p0 ORDER BY to_date(ord_date, 'DD/MM/YYYY')", key)
        End Function

        ''' <summary>
        ''' The antenatal course of one visit, by serial number.
        ''' </summary>
        Public Function LoadAntenatalCourse(ByVal key As Integer, ByVal ptNo As String, ByVal status As String, ByVal slNo As Integer) As DataTable
            Return db.GetDataTable("SELECT * FROM antenatal_course WHERE opn_key = @p0 ORDER BY ac_slno", key)
        End Function

        ''' <summary>
        ''' The previous pregnancies recorded at one visit, by year.
        ''' </summary>
        Public Function LoadPrevPregnancyDetails(ByVal key As Integer, ByVal ptNo As String, ByVal mode As String,
                                                 ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            Return db.GetDataTable("SELECT * FROM prev_pregnancies WHERE opn_key = @p0 ORDER BY pp_year", key)
        End Function
    End Class
End Namespace
