Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.Services
Imports System.Text

Partial Public Class EMR_AntenatalSummary
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs only on the first GET of the page. It checks the session, fills the visit list and
    ''' header, then seeds the From/To date boxes with a 90-day window ending today. Postbacks skip
    ''' all of this.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        ' The visit list and date defaults are built once. A postback keeps whatever the controls
        ' hold and does not query the visit dates again.
        If Not IsPostBack Then
            Dim objgen As New GenFunction
            ' The session check runs before any patient data is read, so the BLL calls below only
            ' happen after it returns.
            objgen.CheckSession()
            ' LoadPreviousVisits catches and logs its own exceptions. A failure while loading
            ' visits therefore still lets the two date boxes below receive their defaults.
            LoadPreviousVisits()
            ' AddDays(-90) moves back by calendar days, so the window crosses month and year
            ' boundaries correctly. Formatting with InvariantCulture keeps '/' as the separator on
            ' any server culture. That produces exactly the 'dd/MM/yyyy' shape that DateWiseSearch
            ' parses back with ConvertToDate.
            txtFrom.Value = Date.Now.AddDays(-90).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
            ' The upper bound is today, in the same invariant 'dd/MM/yyyy' format as the From box,
            ' so both strings can be parsed with one pattern.
            txtTo.Value = Date.Now.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        End If
    End Sub
#Region "Load Previous visits"

    ''' <summary>
    ''' Reads the antenatal visit dates for the patient in the 'pt_no' request value. The first row
    ''' fills the header: date, doctor caption and doctor name. Every row becomes a line in an HTML
    ''' table placed in divViewVisitDates, and the two newest dates go into hidden fields. Row 0 is
    ''' treated as the latest visit throughout, so the method relies on LoadAntenatalNotesDates
    ''' returning rows newest first.
    ''' </summary>
    Private Sub LoadPreviousVisits()
        Dim objOpConsultBLL As New Cylaza.Mediware.CAS.Domain.OpConsultBLL
        Dim ClsDbFunctions As New ClassDbFunctions
        Dim dtOpVisitDates As New DataTable
        Dim sbVisitDatesTable As String = ""
        Dim docDTO As New DoctorSettingsDto
        Dim settingBLL As New Cylaza.Mediware.CAS.Domain.SettingsBLL
        Dim objAntenatalBLL As New Cylaza.Mediware.CAS.Domain.AntenatalBLL
        Dim objDoctorBLL As New Cylaza.Mediware.CAS.Domain.DoctorBLL
        Dim i_Row As Integer
        ' One Try covers every lookup. For example, a doctor lookup that returns no rows makes
        ' Rows(0) throw. Control then jumps to the log call, and any header spans already set keep
        ' their new text.
        Try
            ' Request(...) searches the query string, form, cookies and server variables in turn,
            ' so 'pt_no' may come from any of them. The returned rows are read below for ANT_DATE,
            ' DO_CODE, OPN_KEY and IP_NO.
            dtOpVisitDates = objAntenatalBLL.LoadAntenatalNotesDates(Request("pt_no"))

            ' With no visits the method leaves every span, hidden field and the list container at
            ' their markup defaults, and nothing is logged.
            If dtOpVisitDates.Rows.Count = 0 Then
                Exit Sub
            Else
                ' The header date is the first row's ANT_DATE, formatted by GetDateString with the
                ' same 'dd/MM/yyyy' pattern used everywhere on this page.
                spnDate.InnerText = ClsDbFunctions.GetDateString(dtOpVisitDates.Rows(0)("ANT_DATE"), "dd/MM/yyyy")

                ' The caption comes from the settings of the doctor in the 'DoCode' request value.
                ' The doctor name shown next to it comes from the first visit's DO_CODE, so the
                ' two can belong to different doctors.
                docDTO = settingBLL.GetDoctorSettings(Request("DoCode"))
                ' A non-empty DefaultDocLabel replaces the fallback caption 'Dr:'. An empty label
                ' (length 0) falls through to the fixed text.
                If docDTO.DefaultDocLabel.Length > 0 Then
                    spnDocCaption.InnerText = docDTO.DefaultDocLabel
                Else
                    spnDocCaption.InnerText = "Dr:"
                End If

                ' Looks up the doctor of the newest visit, with an empty second argument. Only the
                ' first returned row is used for the header name.
                Dim drDrInfo As DataTable = objDoctorBLL.GetDoctorInfoList(dtOpVisitDates.Rows(0)("DO_CODE"), "")
                ' The name is the salutation alias and the doctor name joined by one space,
                ' assigned through InnerText so it is written as text rather than markup.
                spnDoctor.InnerText = drDrInfo.Rows(0)("SalutAlias") & " " & drDrInfo.Rows(0)("Doc_Name")

                ' The list is built as one string. It reaches the page only when assigned to the
                ' container after the loop, so an exception mid-loop never leaves a half-built
                ' table on screen.
                sbVisitDatesTable = "<table style='width:100%; border:none;' cellspacing='0' cellpadding='5'>"
                ' The header row carries the 'DatelistHead' class together with inline colours; it
                ' has two columns, date and doctor.
                sbVisitDatesTable &= "<tr style='background: rgb(88, 88, 88);color: White;' class='DatelistHead'>"
                sbVisitDatesTable &= "<td style='border-bottom: 1px solid white;'>Date</td>"
                sbVisitDatesTable &= "<td style='border-bottom: 1px solid white;'>Doctor Name</td>"
                sbVisitDatesTable &= "</tr>"
                ' One table row per visit, in the order the BLL returned them. For three visits,
                ' i_Row takes 0, 1 and 2.
                For i_Row = 0 To dtOpVisitDates.Rows.Count - 1
                    ' Only the first (newest) visit gets the 'ClsSelectedDate' class. That marks
                    ' it as the visit already shown in the header.
                    If i_Row = 0 Then
                        sbVisitDatesTable &= "<tr class='ClsSelectedDate'>"
                    Else
                        sbVisitDatesTable &= "<tr>"
                    End If
                    ' The visible cell holds the formatted date. Two hidden inputs carry the
                    ' visit's OPN_KEY and IP_NO. The ids 'hdnVisitKey' and 'hdnVisitSlno' repeat
                    ' on every row, so a row's values are reached through that row rather than by
                    ' a page-wide id lookup.
                    sbVisitDatesTable &= "<td>" & ClsDbFunctions.GetDateString(dtOpVisitDates.Rows(i_Row)("ANT_DATE"), "dd/MM/yyyy") _
                     & " <input type='hidden' id='hdnVisitKey' value='" & dtOpVisitDates.Rows(i_Row)("OPN_KEY") & "'/>" _
                     & " <input type='hidden' id='hdnVisitSlno' value='" & dtOpVisitDates.Rows(i_Row)("IP_NO").ToString() & "'/>" _
                     & " </td>"

                    ' A separate doctor lookup runs for every visit, including row 0 which was
                    ' already looked up for the header. Ten visits therefore cost eleven doctor
                    ' queries.
                    drDrInfo = objDoctorBLL.GetDoctorInfoList(dtOpVisitDates.Rows(i_Row)("DO_CODE"), "")
                    ' The doctor's alias and name are HTML-encoded before insertion. The visit's
                    ' DO_CODE goes into a hidden 'hdnDocCode' input in the same cell.
                    sbVisitDatesTable &= "<td>" & HttpUtility.HtmlEncode(drDrInfo.Rows(0)("SalutAlias")) & " " & HttpUtility.HtmlEncode(drDrInfo.Rows(0)("Doc_Name")) _
                        & "<input type='hidden' id='hdnDocCode' value='" & HttpUtility.HtmlEncode(dtOpVisitDates.Rows(i_Row)("DO_CODE")) & "' />" _
                        & " </td>"

                    ' Closes the visit row opened by either the selected or the plain '<tr>'
                    ' branch above.
                    sbVisitDatesTable &= "</tr>"

                Next

                'Save Latest Visit date
                If dtOpVisitDates.Rows.Count > 0 Then
                    ' hidTreatmentTDate always gets the newest visit date. This Count check always
                    ' holds here, because an empty result already left the method.
                    hidTreatmentTDate.Value = ClsDbFunctions.GetDateString(dtOpVisitDates.Rows(0)("ANT_DATE"), "dd/MM/yyyy")
                    ' hidTreatmentFDate gets the second-newest date when there is one. With three
                    ' visits, T is row 0's date and F is row 1's date.
                    If dtOpVisitDates.Rows.Count > 1 Then
                        hidTreatmentFDate.Value = ClsDbFunctions.GetDateString(dtOpVisitDates.Rows(1)("ANT_DATE"), "dd/MM/yyyy")
                    Else
                        ' With a single visit both hidden fields hold the same date, so the range
                        ' they describe is one day wide.
                        hidTreatmentFDate.Value = ClsDbFunctions.GetDateString(dtOpVisitDates.Rows(0)("ANT_DATE"), "dd/MM/yyyy")
                    End If
                End If
                ' The table is closed only after every row and both hidden dates are written.
                sbVisitDatesTable &= "</table>"

                ' The whole visit list is assigned as raw HTML in one step, replacing whatever the
                ' container held.
                divViewVisitDates.InnerHtml = sbVisitDatesTable

            End If

        Catch ex As Exception
            ' The log entry names this method through reflection and includes the exception
            ' message and the raw URL of the request. The exception itself is passed along; the
            ' last two arguments are empty strings.
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & _
                      " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

#Region "Private Functions"
    ''' <summary>
    ''' Registers a client script block through the AJAX ScriptManager, so it works for both full
    ''' and partial postbacks. The key joins a timestamp to the second with Rnd(1500), which returns
    ''' the next random Single from 0 up to 1. Two calls in the same second therefore still get
    ''' different keys, and neither is dropped as a duplicate registration. The True flag makes the
    ''' framework wrap the text in script tags.
    ''' </summary>
    Private Sub RunScript(ByVal Script As String)
        ScriptManager.RegisterClientScriptBlock(Page, Me.GetType(), DateTime.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), Script, True)
    End Sub
#End Region


    ''' <summary>
    ''' A shared page method called from client script that returns an HTML fragment of antenatal
    ''' records for one patient. It first gets the list of visits, either within a date range or
    ''' unfiltered. 'Y' in ShowAntenatalCard builds a card per visit: notes, past obstetric and
    ''' medical history, remarks and course. Any other value builds a summary per visit: diagnosis,
    ''' previous pregnancies, course and detailed notes. Being Shared, it cannot touch page controls
    ''' and works only from its arguments. It returns Nothing when no visits are found or when an
    ''' exception is logged.
    ''' </summary>
    <WebMethod()> _
 Public Shared Function DateWiseSearch(ByVal PatientNo As String, ByVal DoCode As String, ByVal Fromdate As String, ByVal Todate As String, ByVal Type As String, ByVal ShowAntenatalCard As String) As String
        Dim objAntenatal As New AntenatalBLL
        Dim dtAntenatalDetails As DataTable
        Dim objGen As New GenFunction
        Dim dtAntenatalNotes As New DataTable
        ' All markup for the response is collected in this one StringBuilder and returned as a
        ' single string at the end of the chosen branch.
        Dim sbPageHTML As New StringBuilder
        Dim dtAntenatalSummary As New DataTable
        ' Key holds the current visit's OPN_KEY. Every per-visit query in both branches is keyed
        ' on it.
        Dim Key As Integer
        Dim fDate, tDate As DateTime
        Try

            ' In VB a Nothing string compares equal to "", so a missing date argument behaves like
            ' an empty one. Both dates must be non-empty for the range query. When only one is
            ' supplied, the unfiltered query runs.
            If Fromdate <> "" And Todate <> "" Then


                ' Both strings are parsed with the 'dd/MM/yyyy' pattern that Page_Load writes into
                ' the date boxes.
                objGen.ConvertToDate(Fromdate, fDate, "dd/MM/yyyy")
                objGen.ConvertToDate(Todate, tDate, "dd/MM/yyyy")


                ' Key 0, the patient number, an empty doctor code and the parsed range select the
                ' visits to report. Each returned row is read later for OPN_KEY, Do_Code and
                ' ANT_DATE, and in the summary branch also IP_NO and pt_no.
                dtAntenatalSummary = objAntenatal.LoadAntenatalNotes(0, PatientNo, "", fDate, tDate, "")


            Else

                objGen.ConvertToDate(Fromdate, fDate, "dd/MM/yyyy")
                objGen.ConvertToDate(Todate, tDate, "dd/MM/yyyy")
                ' Without a complete range, Date.MinValue is passed for both bounds in place of
                ' parsed dates.
                dtAntenatalSummary = objAntenatal.LoadAntenatalNotes(0, PatientNo, "", Date.MinValue, Date.MinValue, "")


            End If


            ' The comparison is exact and case-sensitive. Only 'Y' selects the card layout; 'y',
            ' 'N' or Nothing all take the summary layout.
            If ShowAntenatalCard = "Y" Then
                ' With no visit rows nothing is appended and the function result is never
                ' assigned, so the caller receives Nothing rather than an empty table.
                If dtAntenatalSummary IsNot Nothing AndAlso dtAntenatalSummary.Rows.Count > 0 Then
                    ' The outer table holds one cell per section. Every visit contributes a date
                    ' row followed by its section rows.
                    sbPageHTML.AppendLine("<table class='W100 LGShadow LGBorder' style='width:100%;'>")
                    For Each drSummary As DataRow In dtAntenatalSummary.Rows
                        ' OPN_KEY is converted implicitly to Integer on assignment; this relies on
                        ' late binding, with Option Strict off.
                        Key = drSummary("OPN_KEY")
                        ' The DoCode argument is overwritten with each visit's own doctor. In this
                        ' branch the notes lookup always uses the visit's doctor, whatever the
                        ' caller passed.
                        DoCode = drSummary("Do_Code")
                        ' Loads the notes for this single visit by key and doctor, with no patient
                        ' number and MinValue dates. Only the first returned row is rendered
                        ' below.
                        dtAntenatalNotes = objAntenatal.LoadAntenatalNotes(Key, "", DoCode, Date.MinValue, Date.MinValue, "")

                        'Date
                        sbPageHTML.AppendLine("<tr>")
                        ' The visit date heads each visit's block, whether or not any notes exist
                        ' for it.
                        sbPageHTML.AppendLine("<td ><div class='SubText'>" & objGen.GetDateString(drSummary("ANT_DATE"), "dd/MM/yyyy") & "</div></td>")
                        sbPageHTML.AppendLine("</tr>")

                        ' When the visit has no notes, the rest of the card is skipped. That
                        ' includes past history, remarks and course, so only the date row appears.
                        If dtAntenatalNotes IsNot Nothing AndAlso dtAntenatalNotes.Rows.Count > 0 Then
                            sbPageHTML.AppendLine("<tr>")
                            sbPageHTML.AppendLine("<td>")

                            ' Only the first note row is shown even if the query returns more.
                            Dim drAntenatalNotes As DataRow = dtAntenatalNotes.Rows(0)

                            sbPageHTML.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder  W98'>")
                            ' Each card section uses the same wrapper, a 'TSDashBoard' box with an
                            ' h4 title and a 'DocMaximize' image. Client styling and script hook
                            ' onto those classes.
                            sbPageHTML.AppendLine("<h4>Antenatal Notes<img src='../img/maximize16.png' border='0' class='DocMaximize FLR' title='Maximize View'></h4>")
                            sbPageHTML.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")
                            ' The notes table uses a four-column label/value layout. Section
                            ' titles below span all four columns with colspan='4'.
                            sbPageHTML.AppendLine("<table  class=' clsantentaldata TableData  TableDataHover' style='width:100%;' id='tblAntenatal' cellspacing='0' cellpadding='5' >")

                            sbPageHTML.AppendLine("<tr>")
                            sbPageHTML.AppendLine("<td colspan='4' style='color: #2196f3; font-size: larger;font-weight: bold;'>History</td>")
                            sbPageHTML.AppendLine("</tr>")
                            'husbands name
                            sbPageHTML.AppendLine("<tr>")
                            ' Every field here follows one pattern. A DBNull value still writes
                            ' the label and a bare ':' cell, so each row keeps its cell count and
                            ' the columns stay aligned.
                            If Not IsDBNull(drAntenatalNotes("ANC_HUSNAME")) Then
                                sbPageHTML.AppendLine("<td  colspan='2'  style='width:18%;'>Husband's Name</td>")
                                ' The husband's name takes both column pairs with colspan='2'; its
                                ' value is HTML-encoded.
                                sbPageHTML.AppendLine("<td  colspan='2' style='width:14%;'>: " & HttpUtility.HtmlEncode(drAntenatalNotes("ANC_HUSNAME")) & "</td>")
                            Else
                                sbPageHTML.AppendLine("<td  colspan='2' style='width:18%;'>Husband's Name</td>")
                                sbPageHTML.AppendLine("<td  colspan='2' style='width:14%;'>:</td>")
                            End If
                            sbPageHTML.AppendLine("</tr>")

                            sbPageHTML.AppendLine("<tr>")
                            ' The 'ML' label shows the ANC_MATURITY column.
                            If Not IsDBNull(drAntenatalNotes("ANC_MATURITY")) Then
                                sbPageHTML.AppendLine("<td style='width:18%;'>ML</td>")
                                sbPageHTML.AppendLine("<td  style='width:14%;'>: " & HttpUtility.HtmlEncode(drAntenatalNotes("ANC_MATURITY")) & "</td>")
                            Else
                                sbPageHTML.AppendLine("<td style='width:18%;'>ML</td>")
                                sbPageHTML.AppendLine("<td  style='width:14%;'>:</td>")
                            End If

                            ' 'Past.MC' shows the MENSTRUAL column, encoded, in the second
                            ' label/value pair of the same row.
                            If Not IsDBNull(drAntenatalNotes("MENSTRUAL")) Then
                                sbPageHTML.AppendLine("<td  style='width:16%;'>Past.MC</td>")
                                sbPageHTML.AppendLine("<td>: " & HttpUtility.HtmlEncode(drAntenatalNotes("MENSTRUAL")) & "</td>")
                            Else
                                sbPageHTML.AppendLine("<td  style='width:16%;'>Past.MC</td>")
                                sbPageHTML.AppendLine("<td>:</td>")
                            End If
                            sbPageHTML.AppendLine("</tr>")

                            sbPageHTML.AppendLine("<tr>")

                            ' 'UPT' shows AND_PHYEXAMDATE. A DataRow field is never Nothing, so
                            ' the inner IsNothing test always passes once DBNull is excluded, and
                            ' the value is always formatted by GetDateString before encoding.
                            If Not IsDBNull(drAntenatalNotes("AND_PHYEXAMDATE")) Then
                                sbPageHTML.AppendLine("<td>UPT</td>")
                                sbPageHTML.AppendLine("<td>: " & HttpUtility.HtmlEncode(If(Not IsNothing(drAntenatalNotes("AND_PHYEXAMDATE")), objGen.GetDateString(drAntenatalNotes("AND_PHYEXAMDATE"), "dd/MM/yyyy"), drAntenatalNotes("AND_PHYEXAMDATE"))) & "</td>")
                            Else
                                sbPageHTML.AppendLine("<td>UPT</td>")
                                sbPageHTML.AppendLine("<td>:</td>")
                            End If
                            ' The Gravida count is concatenated as stored, without HtmlEncode, as
                            ' are the abortion and live-birth counts that follow.
                            If Not IsDBNull(drAntenatalNotes("GRAVIDA")) Then
                                sbPageHTML.AppendLine("<td>Gravida</td>")
                                sbPageHTML.AppendLine("<td>: " & drAntenatalNotes("GRAVIDA") & "</td>")
                            Else
                                sbPageHTML.AppendLine("<td>Gravida</td>")
                                sbPageHTML.AppendLine("<td>:</td>")
                            End If
                            sbPageHTML.AppendLine("</tr>")

                            'Abortions
                            sbPageHTML.AppendLine("<tr>")

                            ' Abortions and live births share one row. A DBNull in either still
                            ' writes its label with an empty value.
                            If Not IsDBNull(drAntenatalNotes("TOT_ABORTION")) Then
                                sbPageHTML.AppendLine("<td>Abortions</td>")
                                sbPageHTML.AppendLine("<td>: " & drAntenatalNotes("TOT_ABORTION") & " </td>")
                            Else
                                sbPageHTML.AppendLine("<td>Abortions</td>")
                                sbPageHTML.AppendLine("<td>: </td>")
                            End If
                            'Live
                            If Not IsDBNull(drAntenatalNotes("TOT_LIVE_BIRTH")) Then
                                sbPageHTML.AppendLine("<td>Live</td>")
                                sbPageHTML.AppendLine("<td>: " & drAntenatalNotes("TOT_LIVE_BIRTH") & "</td>")
                            Else
                                sbPageHTML.AppendLine("<td>Live</td>")
                                sbPageHTML.AppendLine("<td>:</td>")
                            End If

                            sbPageHTML.AppendLine("<tr>")
                            ' LMP and EDD are formatted as 'dd/MM/yyyy' through GetDateString.
                            ' DBNull writes the label only, with a bare colon.
                            If Not IsDBNull(drAntenatalNotes("LMP")) Then
                                sbPageHTML.AppendLine("<td>LMP</td>")
                                sbPageHTML.AppendLine("<td>: " + objGen.GetDateString(drAntenatalNotes("LMP"), "dd/MM/yyyy") + "</td>")
                            Else
                                sbPageHTML.AppendLine("<td>LMP</td>")
                                sbPageHTML.AppendLine("<td>:</td>")
                            End If

                            If Not IsDBNull(drAntenatalNotes("EDD")) Then
                                sbPageHTML.AppendLine("<td  style='width:16%;'>EDD</td>")
                                ' As with UPT, the IsNothing test always passes for a non-DBNull
                                ' field, so EDD is always formatted.
                                sbPageHTML.AppendLine("<td>: " & If(Not IsNothing(drAntenatalNotes("EDD")), objGen.GetDateString(drAntenatalNotes("EDD"), "dd/MM/yyyy"), drAntenatalNotes("EDD")) & "</td>")
                            Else
                                sbPageHTML.AppendLine("<td  style='width:16%;'>EDD</td>")
                                sbPageHTML.AppendLine("<td>:</td>")
                            End If
                            sbPageHTML.AppendLine("</tr>")

                            sbPageHTML.AppendLine("<tr>")
                            ' A stored blood group code is translated into its display alias
                            ' through the blood bank lookup, called with an empty first argument.
                            If Not IsDBNull(drAntenatalNotes("BG_CODE")) Then

                                Dim objBlood As New BloodBankBLL
                                Dim dtBlood As New DataTable
                                ' One query per visit, and only when BG_CODE is set.
                                dtBlood = objBlood.GetBloodGroups("", drAntenatalNotes("BG_CODE"))

                                sbPageHTML.AppendLine("<td>Blood Group</td>")
                                ' When the code matches no blood group, only the label cell is
                                ' written for this field.
                                If dtBlood.Rows.Count > 0 Then
                                    ' ToString on a field returns a String, never DBNull, so the
                                    ' IsDBNull test always passes. A DBNull alias prints as an
                                    ' empty string because DBNull.ToString returns "".
                                    sbPageHTML.AppendLine("<td>: " & HttpUtility.HtmlEncode(If(Not IsDBNull(dtBlood.Rows(0)("BGC_Alias").ToString), dtBlood.Rows(0)("BGC_Alias").ToString, "")) & "</td>")
                                End If

                            Else
                                sbPageHTML.AppendLine("<td>Blood Group</td>")
                                sbPageHTML.AppendLine("<td>:</td>")
                            End If
                            ' ICT fills the second label/value pair of the blood group row.
                            If Not IsDBNull(drAntenatalNotes("ANC_ICT")) Then

                                sbPageHTML.AppendLine("<td  style='width:16%;'>ICT</td>")
                                sbPageHTML.AppendLine("<td>: " & HttpUtility.HtmlEncode(drAntenatalNotes("ANC_ICT")) & "</td>")
                            Else
                                sbPageHTML.AppendLine("<td  style='width:16%;'>ICT</td>")
                                sbPageHTML.AppendLine("<td>:</td>")
                            End If

                            sbPageHTML.AppendLine("</tr>")

                            sbPageHTML.AppendLine("<tr>")
                            ' A second section title inside the same notes table separates history
                            ' from complications.
                            sbPageHTML.AppendLine("<td colspan='4' style='color: #2196f3; font-size: larger;font-weight: bold;'>Complications</td>")
                            sbPageHTML.AppendLine("</tr>")
                            sbPageHTML.AppendLine("<tr>")
                            ' 'Maternal' shows ANC_MARITALHIST and 'Foetal' shows US_FL, both
                            ' encoded, with the same DBNull-to-bare-colon pattern.
                            If Not IsDBNull(drAntenatalNotes("ANC_MARITALHIST")) Then
                                sbPageHTML.AppendLine("<td style='width:18%;'>Maternal</td>")
                                sbPageHTML.AppendLine("<td  style='width:14%;'>: " & HttpUtility.HtmlEncode(drAntenatalNotes("ANC_MARITALHIST")) & "</td>")
                            Else
                                sbPageHTML.AppendLine("<td style='width:18%;'>Maternal</td>")
                                sbPageHTML.AppendLine("<td  style='width:14%;'>:</td>")
                            End If

                            If Not IsDBNull(drAntenatalNotes("US_FL")) Then
                                sbPageHTML.AppendLine("<td  style='width:16%;'>Foetal</td>")
                                sbPageHTML.AppendLine("<td>: " & HttpUtility.HtmlEncode(drAntenatalNotes("US_FL")) & "</td>")

                            Else
                                sbPageHTML.AppendLine("<td  style='width:16%;'>Foetal</td>")
                                sbPageHTML.AppendLine("<td>:</td>")
                            End If
                            sbPageHTML.AppendLine("</tr>")
                            ' Closing order mirrors the opening order: inner table, content div,
                            ' dashboard div, cell, then the outer row.
                            sbPageHTML.AppendLine("</table>")


                            sbPageHTML.AppendLine("</div>")
                            sbPageHTML.AppendLine("</div>")
                            sbPageHTML.AppendLine("</td>")
                            sbPageHTML.AppendLine("</tr>")
                            ''SECOND INNER TABLE USG SCAN
                            If dtAntenatalNotes IsNot Nothing AndAlso dtAntenatalNotes.Rows.Count > 0 Then
                                ' drAntenatalNotes1 is the same first row as drAntenatalNotes, so
                                ' either variable reads the same values.
                                Dim drAntenatalNotes1 As DataRow = dtAntenatalNotes.Rows(0)
                                ' Or evaluates all five tests without short-circuiting. The
                                ' section appears when any one column has a value; if all five are
                                ' DBNull, nothing is emitted.
                                If Not IsDBNull(drAntenatalNotes("ANC_USG1")) Or Not IsDBNull(drAntenatalNotes1("ANC_USG2")) Or Not IsDBNull(drAntenatalNotes1("ANC_USG3")) Or Not IsDBNull(drAntenatalNotes1("ANC_USG4")) Or Not IsDBNull(drAntenatalNotes1("ANC_USG5")) Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>")
                                    sbPageHTML.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder  W98'>")
                                    sbPageHTML.AppendLine("<h4>PAST OBSTETRIC HISTORY<img src='../img/maximize16.png' border='0'   class='DocMaximize FLR' title='Maximize View'></h4>")
                                    sbPageHTML.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")
                                    sbPageHTML.AppendLine("<table id='tblantUSG' class='TableData  TableDataHover CommonTable' cellspacing='0' cellpadding='5' style='width:100%;'>")

                                    ' Each row is emitted only for a non-null column, labelled by
                                    ' position. If only ANC_USG3 is set, the table holds a single
                                    ' 'Third' row.
                                    If Not IsDBNull(drAntenatalNotes1("ANC_USG1")) Then
                                        sbPageHTML.AppendLine("<tr>")
                                        sbPageHTML.AppendLine("<td style='width:15%;'>First</td>")
                                        ' Only this first row sets the 15%/85% column widths.
                                        ' Later rows follow the table's column layout.
                                        sbPageHTML.AppendLine("<td style='width:85%;'>" & HttpUtility.HtmlEncode(drAntenatalNotes1("ANC_USG1")) & "</td>")
                                        sbPageHTML.AppendLine("</tr>")
                                    End If
                                    If Not IsDBNull(drAntenatalNotes1("ANC_USG2")) Then
                                        sbPageHTML.AppendLine("<tr>")
                                        sbPageHTML.AppendLine("<td>Second</td>")
                                        sbPageHTML.AppendLine("<td>" & HttpUtility.HtmlEncode(drAntenatalNotes1("ANC_USG2")) & "</td>")
                                        sbPageHTML.AppendLine("</tr>")
                                    End If
                                    If Not IsDBNull(drAntenatalNotes1("ANC_USG3")) Then
                                        sbPageHTML.AppendLine("<tr>")
                                        sbPageHTML.AppendLine("<td>Third</td>")
                                        sbPageHTML.AppendLine("<td>" & HttpUtility.HtmlEncode(drAntenatalNotes1("ANC_USG3")) & "</td>")
                                        sbPageHTML.AppendLine("</tr>")
                                    End If

                                    If Not IsDBNull(drAntenatalNotes1("ANC_USG4")) Then
                                        sbPageHTML.AppendLine("<tr>")
                                        sbPageHTML.AppendLine("<td>Fourth</td>")
                                        sbPageHTML.AppendLine("<td>" & HttpUtility.HtmlEncode(drAntenatalNotes1("ANC_USG4")) & "</td>")
                                        sbPageHTML.AppendLine("</tr>")
                                    End If
                                    If Not IsDBNull(drAntenatalNotes1("ANC_USG5")) Then
                                        sbPageHTML.AppendLine("<tr>")
                                        sbPageHTML.AppendLine("<td>Fifth</td>")
                                        sbPageHTML.AppendLine("<td>" & HttpUtility.HtmlEncode(drAntenatalNotes1("ANC_USG5")) & "</td>")
                                        sbPageHTML.AppendLine("</tr>")
                                    End If
                                    sbPageHTML.AppendLine("</table>")
                                    sbPageHTML.AppendLine("</div>")
                                    sbPageHTML.AppendLine("</div>")
                                    sbPageHTML.AppendLine("</td>")
                                    sbPageHTML.AppendLine("</tr>")

                                End If
                            End If
                            '   Past Medical/Surgical inner table

                            If dtAntenatalNotes IsNot Nothing AndAlso dtAntenatalNotes.Rows.Count > 0 Then
                                Dim drAntenatalNotesPast As DataRow = dtAntenatalNotes.Rows(0)
                                ' The section is shown when any of six history columns has a
                                ' value. ANC_REVIEW is rendered under Obstetrics Remarks instead
                                ' of inside this table.
                                If Not IsDBNull(drAntenatalNotes("ANC_MEDICALHIST")) Or Not IsDBNull(drAntenatalNotesPast("ANC_PASTSURGICAL")) Or Not IsDBNull(drAntenatalNotesPast("ANC_ALLERGIES")) Or Not IsDBNull(drAntenatalNotesPast("ANC_OTHERS")) Or Not IsDBNull(drAntenatalNotesPast("DA_ANTENOTES")) Or Not IsDBNull(drAntenatalNotesPast("ANC_REVIEW")) Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>")
                                    sbPageHTML.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder  W98'>")
                                    sbPageHTML.AppendLine("<h4>PAST MEDICAL/SURGICAL HISTORY<img src='../img/maximize16.png' border='0'   class='DocMaximize FLR' title='Maximize View'></h4>")
                                    sbPageHTML.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")
                                    sbPageHTML.AppendLine("<table id='tblantUSG' class='TableData  TableDataHover CommonTable' cellspacing='0' cellpadding='5' style='width:100%;'>")

                                    ' Each present column becomes a labelled row in a fixed order:
                                    ' medical, surgical, allergy, others, then DA_ANTENOTES under
                                    ' 'ANC'.
                                    If Not IsDBNull(drAntenatalNotesPast("ANC_MEDICALHIST")) Then
                                        sbPageHTML.AppendLine("<tr>")
                                        sbPageHTML.AppendLine("<td style='width:15%;'>Medical</td>")
                                        sbPageHTML.AppendLine("<td style='width:85%;'>" & HttpUtility.HtmlEncode(drAntenatalNotesPast("ANC_MEDICALHIST")) & "</td>")
                                        sbPageHTML.AppendLine("</tr>")
                                    End If
                                    If Not IsDBNull(drAntenatalNotesPast("ANC_PASTSURGICAL")) Then
                                        sbPageHTML.AppendLine("<tr>")
                                        sbPageHTML.AppendLine("<td>Surgical</td>")
                                        sbPageHTML.AppendLine("<td>" & HttpUtility.HtmlEncode(drAntenatalNotesPast("ANC_PASTSURGICAL")) & "</td>")
                                        sbPageHTML.AppendLine("</tr>")
                                    End If
                                    If Not IsDBNull(drAntenatalNotesPast("ANC_ALLERGIES")) Then
                                        sbPageHTML.AppendLine("<tr>")
                                        sbPageHTML.AppendLine("<td>Allergy</td>")
                                        sbPageHTML.AppendLine("<td>" & HttpUtility.HtmlEncode(drAntenatalNotesPast("ANC_ALLERGIES")) & "</td>")
                                        sbPageHTML.AppendLine("</tr>")
                                    End If

                                    If Not IsDBNull(drAntenatalNotesPast("ANC_OTHERS")) Then
                                        sbPageHTML.AppendLine("<tr>")
                                        sbPageHTML.AppendLine("<td>Others</td>")
                                        sbPageHTML.AppendLine("<td>" & HttpUtility.HtmlEncode(drAntenatalNotesPast("ANC_OTHERS")) & "</td>")
                                        sbPageHTML.AppendLine("</tr>")
                                    End If
                                    If Not IsDBNull(drAntenatalNotesPast("DA_ANTENOTES")) Then
                                        sbPageHTML.AppendLine("<tr>")
                                        sbPageHTML.AppendLine("<td>ANC</td>")
                                        sbPageHTML.AppendLine("<td>" & HttpUtility.HtmlEncode(drAntenatalNotesPast("DA_ANTENOTES")) & "</td>")
                                        sbPageHTML.AppendLine("</tr>")
                                    End If
                                    sbPageHTML.AppendLine("</table>")
                                    sbPageHTML.AppendLine("</div>")
                                    sbPageHTML.AppendLine("</div>")
                                    sbPageHTML.AppendLine("</td>")
                                    sbPageHTML.AppendLine("</tr>")

                                End If
                            End If

                            'Obstetrics Remarks
                            If dtAntenatalNotes.Rows.Count > 0 Then
                                Dim drAntenatalNotesRemarks As DataRow = dtAntenatalNotes.Rows(0)
                                sbPageHTML.AppendLine("<tr>")
                                sbPageHTML.AppendLine("<td>")
                                sbPageHTML.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder  W98'>")
                                sbPageHTML.AppendLine("<h4>Obstetrics Remarks <img src='../img/maximize16.png' border='0'   class='DocMaximize FLR' title='Maximize View'></h4>")
                                sbPageHTML.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")

                                Dim dtObstetricsRemarks As New DataTable
                                ' Lab values for the visit come from a separate query keyed on the
                                ' same OPN_KEY, called with an empty string and 0. Its table is
                                ' written only when rows exist.
                                dtObstetricsRemarks = objAntenatal.LoadObstetricsRemarks(Key, "", 0)
                                If dtObstetricsRemarks.Rows.Count > 0 Then
                                    sbPageHTML.AppendLine("<table id='tblantObtetricsRem' class='TableData  TableDataHover CommonTable' cellspacing='0' cellpadding='5' style='width:100%;'>")
                                    ' The heading row has twelve cells, matching the twelve cells
                                    ' written for each data row below.
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td class='TableData'>Sl.No</td>")
                                    sbPageHTML.AppendLine("<td class='TableData'> Date</td>")
                                    sbPageHTML.AppendLine("<td class='TableData'> Hb%</td>")
                                    sbPageHTML.AppendLine("<td class='TableData'> PLT Cour</td>")
                                    sbPageHTML.AppendLine("<td class='TableData'> B.T.</td>")
                                    sbPageHTML.AppendLine("<td class='TableData'> C.T.</td>")
                                    sbPageHTML.AppendLine("<td class='TableData'> HBSAg</td>")
                                    sbPageHTML.AppendLine("<td class='TableData'> VDRL</td>")
                                    sbPageHTML.AppendLine("<td class='TableData'> HIV</td>")
                                    sbPageHTML.AppendLine("<td class='TableData'> TSH</td>")
                                    sbPageHTML.AppendLine("<td class='TableData'> GTT</td>")
                                    sbPageHTML.AppendLine("<td class='TableData'> RBS</td>")
                                    sbPageHTML.AppendLine("</tr>")

                                    ' sloc numbers the lab rows from 1 within each visit and
                                    ' ignores any stored sequence. Three rows print as 1, 2 and 3.
                                    Dim sloc As Integer = 0
                                    For Each drObst As DataRow In dtObstetricsRemarks.Rows
                                        sbPageHTML.AppendLine("<tr>")
                                        sloc = sloc + 1
                                        sbPageHTML.AppendLine("<td class='TableData'>" & sloc & "</td>")
                                        ' Every lab value goes through ToString before HtmlEncode,
                                        ' so a DBNull prints as an empty cell.
                                        sbPageHTML.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drObst("ORD_Date").ToString) & "</td>")
                                        sbPageHTML.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drObst("ORC_HAEMOGLOBIN").ToString) & "</td>")
                                        sbPageHTML.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drObst("ORC_PLATELET").ToString) & "</td>")
                                        sbPageHTML.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drObst("ORC_BT").ToString) & "</td>")
                                        sbPageHTML.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drObst("ORC_CT").ToString) & "</td>")
                                        sbPageHTML.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drObst("ORC_HBSAG").ToString) & "</td>")
                                        ' The VDRL column reads the ORC_VRDL field.
                                        sbPageHTML.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drObst("ORC_VRDL").ToString) & "</td>")
                                        sbPageHTML.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drObst("ORC_HIV").ToString) & "</td>")
                                        sbPageHTML.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drObst("ORC_TSH").ToString) & "</td>")
                                        sbPageHTML.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drObst("ORC_GTT").ToString) & "</td>")
                                        sbPageHTML.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drObst("ORC_RBS").ToString) & "</td>")
                                        sbPageHTML.AppendLine("</tr>")
                                    Next
                                    sbPageHTML.AppendLine("</table>")
                                End If

                                ' The Remarks table is always written, below the lab table when
                                ' there is one.
                                sbPageHTML.AppendLine("<table id='tblantinvgst' class='TableData  TableDataHover CommonTable' cellspacing='0' cellpadding='5' style='width:100%;'>")
                                sbPageHTML.AppendLine("<tr>")
                                sbPageHTML.AppendLine("<td style='width:15%;'>Remarks :</td>")
                                ' ANC_REVIEW goes through ToString before encoding, so a DBNull
                                ' remark shows as an empty cell.
                                sbPageHTML.AppendLine("<td style='width:85%;'>" & HttpUtility.HtmlEncode(drAntenatalNotesRemarks("ANC_REVIEW").ToString) & "</td>")
                                sbPageHTML.AppendLine("</tr>")


                                sbPageHTML.AppendLine("</table>")

                                sbPageHTML.AppendLine("</div>")
                                sbPageHTML.AppendLine("</div>")
                                sbPageHTML.AppendLine("</td>")
                                sbPageHTML.AppendLine("</tr>")
                            End If

                            ' Clear removes the note rows before the variable is reused for course
                            ' data. After this point drAntenatalNotes and the other row variables
                            ' point to rows of a cleared table and must not be read.
                            dtAntenatalNotes.Clear()

                            ' Course entries for the visit, using the same arguments as the course
                            ' query in the summary branch.
                            dtAntenatalNotes = objAntenatal.LoadAntenatalCourse(Key, "", "N", 0) 'loading antenatal course
                            ' The course section is omitted when the visit has no course rows.
                            If dtAntenatalNotes IsNot Nothing AndAlso dtAntenatalNotes.Rows.Count > 0 Then
                                sbPageHTML.AppendLine("<tr>")
                                sbPageHTML.AppendLine("<td>")
                                sbPageHTML.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder  W98'>")
                                sbPageHTML.AppendLine("<h4>Antenatal Courses<img src='../img/maximize16.png' border='0'   class='DocMaximize FLR' title='Maximize View'></h4>")
                                sbPageHTML.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")

                                sbPageHTML.AppendLine("<table id='tblantcoursesumm' class='TableData  TableDataHover CommonTable' cellspacing='0' cellpadding='5' style='width:100%;'>")
                                sbPageHTML.AppendLine("<tr>")
                                ' Nine headings, matching the nine cells written per course row
                                ' below.
                                sbPageHTML.AppendLine("<td class='TableData'>Sl.No</td>")
                                sbPageHTML.AppendLine("<td class='TableData'>Date</td>")
                                sbPageHTML.AppendLine("<td class='TableData'> Wt</td>")
                                sbPageHTML.AppendLine("<td class='TableData'> BP</td>")
                                sbPageHTML.AppendLine("<td class='TableData'> UT</td>")
                                sbPageHTML.AppendLine("<td class='TableData'> Pre</td>")
                                sbPageHTML.AppendLine("<td class='TableData'> FHS</td>")
                                sbPageHTML.AppendLine("<td class='TableData'> On EXAMINATION</td>")
                                sbPageHTML.AppendLine("<td class='TableData'> ADVISE</td>")
                                sbPageHTML.AppendLine("</tr>")


                                For Each drCourse As DataRow In dtAntenatalNotes.Rows
                                    sbPageHTML.AppendLine("<tr>")
                                    ' The serial number is the stored AC_SLNO, not a counter, so
                                    ' gaps or ordering come straight from the data.
                                    sbPageHTML.AppendLine("<td class='TableData'>" & drCourse("AC_SLNO") & "</td>")

                                    sbPageHTML.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drCourse("AC_DATE")) & "</td>")

                                    ' Val reads the leading number of the text. '72.5' or '72 kg'
                                    ' is non-zero and prints as stored, while '0' or text with no
                                    ' leading digits gives 0 and prints as a blank cell. IIf
                                    ' evaluates both branches before choosing one.
                                    sbPageHTML.AppendLine("<td class='TableData'>" & IIf(Val(drCourse("AC_WEIGHT")) = 0, "", drCourse("AC_WEIGHT")) & "</td>")

                                    ' A DBNull blood pressure becomes an empty string before
                                    ' encoding.
                                    sbPageHTML.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(drCourse("AC_BP")), "", drCourse("AC_BP"))) & "</td>")

                                    ' ACC_UT is centred; unlike BP, presentation and FHS it has no
                                    ' DBNull substitution before encoding.
                                    sbPageHTML.AppendLine("<td class='TableData' style='text-align:center;'>" & HttpUtility.HtmlEncode(drCourse("ACC_UT")) & "</td>")

                                    sbPageHTML.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(drCourse("AC_PRESENTN")), "", drCourse("AC_PRESENTN"))) & "</td>")
                                    sbPageHTML.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(drCourse("AC_FH")), "", drCourse("AC_FH"))) & "</td>")
                                    ' AC_COMM appears under 'On EXAMINATION' and ACC_COMPLAINTS
                                    ' under 'ADVISE'. The inline styles preserve line breaks and
                                    ' let long words wrap anywhere.
                                    sbPageHTML.AppendLine("<td class='TableData' style='word-wrap: break-word; text-overflow: ellipsis;white-space: pre-wrap;word-break: break-all;'>" & HttpUtility.HtmlEncode(drCourse("AC_COMM")) & "</td>")
                                    sbPageHTML.AppendLine("<td class='TableData' style='word-wrap: break-word; text-overflow: ellipsis;white-space: pre-wrap;word-break: break-all;'>" & HttpUtility.HtmlEncode(drCourse("ACC_COMPLAINTS").ToString) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                Next

                                sbPageHTML.AppendLine("</table>")

                                sbPageHTML.AppendLine("</div>")
                                sbPageHTML.AppendLine("</div>")
                                sbPageHTML.AppendLine("</td>")
                                sbPageHTML.AppendLine("</tr>")
                            End If
                        End If

                    Next
                    ' The result is assigned only after every visit is rendered. An exception
                    ' partway through goes to the Catch, and the partial markup is discarded.
                    sbPageHTML.AppendLine("</table>")
                    DateWiseSearch = sbPageHTML.ToString
                End If
            Else
                ' Summary layout. It has the same empty-result behaviour as the card layout: no
                ' visits means the function returns Nothing.
                If dtAntenatalSummary IsNot Nothing AndAlso dtAntenatalSummary.Rows.Count > 0 Then
                    sbPageHTML.AppendLine("<table class='W100 LGShadow LGBorder' style='width:100%;'>")

                    For Each drSummary As DataRow In dtAntenatalSummary.Rows
                        ' Each visit costs four separate queries here: previous pregnancies, the
                        ' consultation, the course and the notes.
                        Key = drSummary("OPN_KEY")
                        ' Previous pregnancies are loaded with this visit's key, the caller's
                        ' patient number, the 'SUMMARY' mode string and MinValue dates.
                        dtAntenatalDetails = objAntenatal.LoadPrevPregnancyDetails(Key, PatientNo, "SUMMARY", Date.MinValue, Date.MinValue)
                        'Date
                        sbPageHTML.AppendLine("<tr>")
                        ' Each visit block starts with its date row, as in the card layout.
                        sbPageHTML.AppendLine("<td ><div class='SubText'>" & objGen.GetDateString(drSummary("ANT_DATE"), "dd/MM/yyyy") & "</div></td>")
                        sbPageHTML.AppendLine("</tr>")

                        ' ----Diagnosis Section 
                        Dim objOpConsultDTO As New OpConsultDto
                        Dim objconsult As New OpConsultBLL
                        ' The consultation record for this visit is fetched by the visit's IP_NO,
                        ' pt_no and Do_Code, with 'N' as the last argument. Only OpnKey and
                        ' OtherDiagnosis are used.
                        objOpConsultDTO = objconsult.GetOpConsultation(drSummary("IP_NO"), drSummary("pt_no"), drSummary("Do_Code"), "N")

                        ' An OpnKey of 0 or less counts as no consultation, and AndAlso then skips
                        ' the Trim. The box appears only when there is a non-blank diagnosis text.
                        If objOpConsultDTO.OpnKey > 0 AndAlso objOpConsultDTO.OtherDiagnosis.Trim() <> "" Then

                            sbPageHTML.AppendLine("<tr>")
                            sbPageHTML.AppendLine("<td>")
                            sbPageHTML.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder  W98' style='box-sizing: border-box;'>")
                            sbPageHTML.AppendLine("<h4>Diagnosis</h4>")
                            ' pre-wrap keeps the line breaks of the diagnosis text, and the text
                            ' is HTML-encoded before insertion.
                            sbPageHTML.AppendLine("<div class='' style='margin-bottom: 0px;white-space:pre-wrap;word-break:break-word;padding:8px;'>" & HttpUtility.HtmlEncode(objOpConsultDTO.OtherDiagnosis) & "")
                            sbPageHTML.AppendLine("</div>")
                            sbPageHTML.AppendLine("</div>")
                            sbPageHTML.AppendLine("</td>")
                            sbPageHTML.AppendLine("</tr>")
                        End If

                        ' The Previous Pregnancies table is written only when the pregnancy query
                        ' returned rows.
                        If dtAntenatalDetails IsNot Nothing AndAlso dtAntenatalDetails.Rows.Count > 0 Then

                            sbPageHTML.AppendLine("<tr>")
                            sbPageHTML.AppendLine("<td>")
                            sbPageHTML.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder LGShadow W98'>")
                            sbPageHTML.AppendLine("<h4>Previous Pregnancies <img src='../img/maximize16.png' border='0' class='DocMaximize FLR' title='Maximize View'></h4>")
                            sbPageHTML.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")

                            sbPageHTML.AppendLine("<table class='clsantentaldata TableData  TableDataHover' style='width:100%;' cellspacing='0' cellpadding='5'>")

                            ' Ten headings, matching the ten cells written for each pregnancy row.
                            sbPageHTML.AppendLine("<tr>")
                            sbPageHTML.AppendLine("<td class='TableHead'>Sl.No</td>")
                            sbPageHTML.AppendLine("<td class='TableHead'> Year</td>")
                            sbPageHTML.AppendLine("<td class='TableHead'> Gender</td>")
                            sbPageHTML.AppendLine("<td class='TableHead'> Gest.age(weeks)</td>")
                            sbPageHTML.AppendLine("<td class='TableHead'> Birth wt.(kg)</td>")
                            sbPageHTML.AppendLine("<td class='TableHead'> Type of delivery</td>")
                            sbPageHTML.AppendLine("<td class='TableHead'> Place of birth</td>")
                            sbPageHTML.AppendLine("<td class='TableHead'> Duration</td>")
                            sbPageHTML.AppendLine("<td class='TableHead'> Current status</td>")
                            sbPageHTML.AppendLine("<td class='TableHead'> Comments</td>")

                            sbPageHTML.AppendLine("</tr>")
                            ' Pregnancies are numbered from 1 within each visit, in the order the
                            ' query returned them.
                            Dim i_Sno As Integer = 1
                            For Each drAntenatal As DataRow In dtAntenatalDetails.Rows

                                sbPageHTML.AppendLine("<tr>")

                                sbPageHTML.AppendLine("<td class='TableData'>" & i_Sno & "</td>")
                                ' PP_YEAR is concatenated without encoding.
                                sbPageHTML.AppendLine("<td class='TableData'>" & drAntenatal("PP_YEAR") & "</td>")
                                ' 'F' and 'M' are shown as Female and Male. Any other stored value
                                ' is shown encoded as it is, and DBNull gives an empty cell so the
                                ' row keeps its ten cells.
                                If Not IsDBNull(drAntenatal("PP_GENDER")) Then
                                    If drAntenatal("PP_GENDER") = "F" Then
                                        sbPageHTML.AppendLine("<td class='TableData'>Female</td>")
                                    ElseIf drAntenatal("PP_GENDER") = "M" Then
                                        sbPageHTML.AppendLine("<td class='TableData'>Male</td>")
                                    Else
                                        sbPageHTML.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drAntenatal("PP_GENDER")) & "</td>")
                                    End If
                                Else
                                    sbPageHTML.AppendLine("<td class='TableData'></td>")
                                End If
                                sbPageHTML.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drAntenatal("PP_GESTAGE")) & "</td>")
                                sbPageHTML.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drAntenatal("PP_BIRTHWT")) & "</td>")
                                sbPageHTML.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drAntenatal("PP_DELTYPE")) & "</td>")
                                sbPageHTML.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drAntenatal("PP_BIRTHPLACE")) & "</td>")
                                sbPageHTML.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drAntenatal("PP_DURATION")) & "</td>")
                                sbPageHTML.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drAntenatal("PPC_CURRSTATUS")) & "</td>")
                                ' Comments use the wrapping styles so long free text breaks inside
                                ' the cell instead of widening the table.
                                sbPageHTML.AppendLine("<td class='TableData' style='word-wrap: break-word; text-overflow: ellipsis;white-space: pre-wrap;word-break: break-all;'>" & HttpUtility.HtmlEncode(drAntenatal("PP_COMMENTS")) & "</td>")
                                sbPageHTML.AppendLine("</tr>")

                                i_Sno = i_Sno + 1
                            Next
                            sbPageHTML.AppendLine("</table>")

                            sbPageHTML.AppendLine("</div>")
                            sbPageHTML.AppendLine("</div>")
                            sbPageHTML.AppendLine("</td>")
                            sbPageHTML.AppendLine("</tr>")
                        End If

                        ' The pregnancy rows are cleared before the variable is reused for course
                        ' data.
                        dtAntenatalDetails.Clear()
                        ' Course entries for the same visit, rendered with a wider column set than
                        ' the card layout.
                        dtAntenatalDetails = objAntenatal.LoadAntenatalCourse(Key, "", "N", 0)
                        ' Without course rows the section is omitted entirely.
                        If dtAntenatalDetails IsNot Nothing AndAlso dtAntenatalDetails.Rows.Count > 0 Then

                            sbPageHTML.AppendLine("<tr>")
                            sbPageHTML.AppendLine("<td>")
                            sbPageHTML.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder LGShadow W98'>")
                            sbPageHTML.AppendLine("<h4>Antenatal Courses<img src='../img/maximize16.png' border='0' class='DocMaximize FLR' title='Maximize View'></h4>")
                            sbPageHTML.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")

                            sbPageHTML.AppendLine("<table class='clsantentaldata TableData  TableDataHover' style='width:100%;' cellspacing='0' cellpadding='5'>")

                            sbPageHTML.AppendLine("<tr>")
                            sbPageHTML.AppendLine("<td class='TableData'>Sl.No</td>")
                            sbPageHTML.AppendLine("<td class='TableData'>Date</td>")
                            sbPageHTML.AppendLine("<td class='TableData'> Weight(Kg)</td>")
                            sbPageHTML.AppendLine("<td class='TableData'> BP</td>")
                            sbPageHTML.AppendLine("<td class='TableData'> Gest.age(U)</td>")
                            ' 'HIDECOLUMNS' (exact, case-sensitive) drops five columns:
                            ' Gest.age(D), Liquor status, Odema.ft, Signature and High Risk. That
                            ' leaves 12 of 17. The heading and row code use identical tests, so
                            ' cells stay under their headings. Type <> Nothing is the same as Type
                            ' <> "" in VB, so the equality test alone decides.
                            If Type <> Nothing AndAlso Type = "HIDECOLUMNS" Then
                                ' Do nothing..
                            Else
                                sbPageHTML.AppendLine("<td class='TableData'> Gest.age(D)</td>")
                            End If


                            sbPageHTML.AppendLine("<td class='TableData'> Fundal Ht(cm)</td>")
                            sbPageHTML.AppendLine("<td class='TableData'> Urine Sug/Pro</td>")
                            sbPageHTML.AppendLine("<td class='TableData'> Hb(gm%)</td>")
                            sbPageHTML.AppendLine("<td class='TableData'> Presentation</td>")
                            sbPageHTML.AppendLine("<td class='TableData'> FHS</td>")
                            If Type <> Nothing AndAlso Type = "HIDECOLUMNS" Then
                                ' Do nothing..
                            Else
                                sbPageHTML.AppendLine("<td class='TableData'> Liquor status</td>")
                                sbPageHTML.AppendLine("<td class='TableData'> Odema.ft</td>")
                            End If

                            ' Return visit always shows, placed between the optional liquor/oedema
                            ' pair and the optional signature/risk pair.
                            sbPageHTML.AppendLine("<td class='TableData'> Return visit</td>")
                            If Type <> Nothing AndAlso Type = "HIDECOLUMNS" Then
                                ' Do nothing..
                            Else
                                sbPageHTML.AppendLine("<td class='TableData'> Signature</td>")
                                sbPageHTML.AppendLine("<td class='TableData'> High Risk</td>")
                            End If
                            sbPageHTML.AppendLine("<td class='TableData'> Comments</td>")

                            sbPageHTML.AppendLine("</tr>")

                            ' Each course row writes its cells in the same order as the headings,
                            ' and skips the same five cells under 'HIDECOLUMNS'.
                            For Each drKey As DataRow In dtAntenatalDetails.Rows

                                sbPageHTML.AppendLine("<tr>")

                                sbPageHTML.AppendLine("<td class='TableData'>" & drKey("AC_SLNO") & "</td>")
                                sbPageHTML.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drKey("AC_DATE")) & "</td>")
                                ' ToString turns a DBNull weight into "", which Val reads as 0.
                                ' Missing and zero weights therefore both print blank.
                                sbPageHTML.AppendLine("<td class='TableData'>" & IIf(Val(drKey("AC_WEIGHT").ToString) = 0, "", drKey("AC_WEIGHT")) & "</td>")

                                sbPageHTML.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drKey("AC_BP")) & "</td>")
                                sbPageHTML.AppendLine("<td class='TableData' style='text-align:center;'>" & HttpUtility.HtmlEncode(drKey("AC_GESTAGEU")) & "</td>")

                                ' Same condition as the heading test above. The two must change
                                ' together, or every later cell shifts one column.
                                If Type <> Nothing AndAlso Type = "HIDECOLUMNS" Then
                                    ' Do nothing..
                                Else
                                    sbPageHTML.AppendLine("<td class='TableData' style='text-align:center;'>" & HttpUtility.HtmlEncode(drKey("AC_GESTAGE")) & "</td>")
                                End If


                                sbPageHTML.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drKey("AC_FUNDALHT")) & "</td>")
                                sbPageHTML.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drKey("AC_URINESUG")) & "</td>")
                                sbPageHTML.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drKey("AC_HB")) & "</td>")
                                sbPageHTML.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drKey("AC_PRESENTN")) & "</td>")
                                sbPageHTML.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drKey("AC_FH")) & "</td>")
                                If Type <> Nothing AndAlso Type = "HIDECOLUMNS" Then
                                    ' Do nothing..
                                Else
                                    sbPageHTML.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drKey("ACC_LIQUORSTATE")) & "</td>")
                                    sbPageHTML.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drKey("AC_ODEMAFT")) & "</td>")
                                End If

                                sbPageHTML.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drKey("AND_RETVISIT")) & "</td>")
                                If Type <> Nothing AndAlso Type = "HIDECOLUMNS" Then
                                    ' Do nothing..
                                Else
                                    sbPageHTML.AppendLine("<td class='TableData' style='text-align:center;'>" & HttpUtility.HtmlEncode(drKey("AC_SIGN")) & "</td>")
                                    sbPageHTML.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drKey("AC_HRISK")) & "</td>")
                                End If
                                sbPageHTML.AppendLine("<td class='TableData' style='word-wrap: break-word; text-overflow: ellipsis;white-space: pre-wrap;word-break: break-all;'>" & HttpUtility.HtmlEncode(drKey("AC_COMM")) & "</td>")


                                sbPageHTML.AppendLine("</tr>")


                            Next
                            sbPageHTML.AppendLine("</table>")

                            sbPageHTML.AppendLine("</div>")
                            sbPageHTML.AppendLine("</div>")
                            sbPageHTML.AppendLine("</td>")
                            sbPageHTML.AppendLine("</tr>")
                        End If

                        dtAntenatalDetails.Clear()
                        ' Unlike the card layout, this lookup uses the DoCode argument as passed
                        ' by the caller, not the visit's Do_Code. A visit recorded under another
                        ' doctor may therefore return no notes.
                        dtAntenatalDetails = objAntenatal.LoadAntenatalNotes(Key, "", DoCode, Date.MinValue, Date.MinValue, "")
                        ' The detailed notes section needs a row with a non-null LMP. LMP is
                        ' printed below without its own DBNull check, and a visit whose notes lack
                        ' it shows no notes section.
                        If dtAntenatalDetails IsNot Nothing AndAlso dtAntenatalDetails.Rows.Count > 0 AndAlso Not IsDBNull(dtAntenatalDetails.Rows(0)("LMP")) Then
                            Dim drKey As DataRow = dtAntenatalDetails.Rows(0)

                            sbPageHTML.AppendLine("<tr>")
                            sbPageHTML.AppendLine("<td>")
                            sbPageHTML.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder LGShadow W98'>")
                            sbPageHTML.AppendLine("<h4>Antenatal Notes<img src='../img/maximize16.png' border='0' class='DocMaximize FLR' title='Maximize View'></h4>")
                            sbPageHTML.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")

                            sbPageHTML.AppendLine("<table class='clsantentaldata TableData  TableDataHover' style='width:100%;'>")

                            sbPageHTML.AppendLine("<tr>")
                            sbPageHTML.AppendLine("<td colspan='4' style='color: rgb(36, 36, 240); font-size: larger;font-weight: bold;'>History</td>")
                            sbPageHTML.AppendLine("</tr>")

                            sbPageHTML.AppendLine("<tr>")
                            sbPageHTML.AppendLine("<td style='width:18%;'>LMP</td>")
                            ' LMP and 'EDD by date' share the first row; a DBNull EDD prints empty
                            ' rather than being skipped.
                            sbPageHTML.AppendLine("<td  style='width:14%;'>: " & objGen.GetDateString(drKey("LMP"), "dd/MM/yyyy") & "</td>")
                            sbPageHTML.AppendLine("<td  style='width:16%;'>EDD by date</td>")
                            sbPageHTML.AppendLine("<td>: " & If(Not IsDBNull(drKey("EDD")), objGen.GetDateString(drKey("EDD"), "dd/MM/yyyy"), "") & "</td>")
                            sbPageHTML.AppendLine("</tr>")

                            sbPageHTML.AppendLine("<tr>")
                            sbPageHTML.AppendLine("<td>US</td>")
                            ' The US date and revised EDD follow the same rule: formatted when
                            ' present, empty when DBNull.
                            sbPageHTML.AppendLine("<td>: " & If(Not IsDBNull(drKey("US")), objGen.GetDateString(drKey("US"), "dd/MM/yyyy"), "") & "</td>")
                            sbPageHTML.AppendLine("<td>Revised EDD</td>")
                            sbPageHTML.AppendLine("<td>: " & If(Not IsDBNull(drKey("EDD_REVISED")), objGen.GetDateString(drKey("EDD_REVISED"), "dd/MM/yyyy"), "") & "</td>")
                            sbPageHTML.AppendLine("</tr>")

                            sbPageHTML.AppendLine("<tr>")
                            sbPageHTML.AppendLine("<td>Menarche Year</td>")
                            ' Menarche and marital years are always written, whether or not they
                            ' have a value.
                            sbPageHTML.AppendLine("<td>: " & HttpUtility.HtmlEncode(drKey("ANN_MENARCH")) & "</td>")

                            sbPageHTML.AppendLine("<td>Marital Year</td>")
                            sbPageHTML.AppendLine("<td>: " & HttpUtility.HtmlEncode(drKey("ANN_MARITAL")) & "</td>")
                            sbPageHTML.AppendLine("</tr>")

                            ' Optional fields from here on are written only when present. A row
                            ' can hold fewer than four cells when one side of a pair is missing.
                            If Not IsDBNull(drKey("LMP_CYCLE")) Then
                                sbPageHTML.AppendLine("<tr>")
                                sbPageHTML.AppendLine("<td>Previous cycles</td>")
                                sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("LMP_CYCLE")) & "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            End If


                            sbPageHTML.AppendLine("<tr>")
                            ' Gravida and para counts are concatenated without encoding; either
                            ' one can be missing from the row.
                            If Not IsDBNull(drKey("GRAVIDA")) Then
                                sbPageHTML.AppendLine("<td>Gravida</td>")
                                sbPageHTML.AppendLine("<td>: " & drKey("GRAVIDA") & "</td>")

                            End If
                            If Not IsDBNull(drKey("para")) Then
                                sbPageHTML.AppendLine("<td>Para</td>")
                                sbPageHTML.AppendLine("<td>: " & drKey("para") & "</td>")
                            End If
                            sbPageHTML.AppendLine("</tr>")

                            sbPageHTML.AppendLine("<tr>")
                            If Not IsDBNull(drKey("TOT_LIVE_BIRTH")) Then
                                sbPageHTML.AppendLine("<td>Total live births</td>")
                                sbPageHTML.AppendLine("<td>: " & drKey("TOT_LIVE_BIRTH") & "</td>")
                            End If
                            If Not IsDBNull(drKey("TOT_ABORTION")) Then
                                sbPageHTML.AppendLine("<td>Total abortions</td>")
                                sbPageHTML.AppendLine("<td>: " & drKey("TOT_ABORTION") & " </td>")
                            End If
                            sbPageHTML.AppendLine("</tr>")

                            sbPageHTML.AppendLine("<tr>")
                            If Not IsDBNull(drKey("TOT_ECTOPIC")) Then
                                sbPageHTML.AppendLine("<td>Total ectopic</td>")
                                sbPageHTML.AppendLine("<td>: " & drKey("TOT_ECTOPIC") & "</td>")
                            End If
                            If Not IsDBNull(drKey("TOT_STILLBIRTH")) Then
                                sbPageHTML.AppendLine("<td>Total stillbirths</td>")
                                sbPageHTML.AppendLine("<td>: " & drKey("TOT_STILLBIRTH") & " </td>")
                            End If
                            sbPageHTML.AppendLine("</tr>")

                            sbPageHTML.AppendLine("<tr>")
                            ' These counts and weights are hidden when DBNull or zero. AndAlso
                            ' keeps the numeric comparison from running on a DBNull. A
                            ' TOT_NEONATAL_DEATH of 0 hides the row's first pair, while 2 prints
                            ' ': 2'.
                            If Not IsDBNull(drKey("TOT_NEONATAL_DEATH")) AndAlso drKey("TOT_NEONATAL_DEATH") <> 0 Then
                                sbPageHTML.AppendLine("<td>Total neonatal deaths</td>")
                                sbPageHTML.AppendLine("<td>: " & drKey("TOT_NEONATAL_DEATH") & "</td>")
                            End If
                            If Not IsDBNull(drKey("HEAVY_BIRTH_WEIGHT")) AndAlso drKey("HEAVY_BIRTH_WEIGHT") <> 0 Then
                                sbPageHTML.AppendLine("<td>Heaviest birth weight</td>")
                                ' Birth weights get a 'kg' suffix appended after the stored
                                ' number.
                                sbPageHTML.AppendLine("<td>: " & drKey("HEAVY_BIRTH_WEIGHT") & "kg</td>")
                            End If
                            sbPageHTML.AppendLine("</tr>")

                            sbPageHTML.AppendLine("<tr>")
                            ' Total pregnancies and lowest birth weight use the same null-or-zero
                            ' rule.
                            If Not IsDBNull(drKey("TOT_PREGNANCY")) AndAlso drKey("TOT_PREGNANCY") <> 0 Then
                                sbPageHTML.AppendLine("<td>Total pregnancies</td>")
                                sbPageHTML.AppendLine("<td>: " & drKey("TOT_PREGNANCY") & "</td>")
                            End If
                            If Not IsDBNull(drKey("LOW_BIRTH_WEIGHT")) AndAlso drKey("LOW_BIRTH_WEIGHT") <> 0 Then
                                sbPageHTML.AppendLine("<td>Lowest birth weight</td>")
                                sbPageHTML.AppendLine("<td>: " & drKey("LOW_BIRTH_WEIGHT") & "kg</td>")
                            End If
                            sbPageHTML.AppendLine("</tr>")

                            ' Free-text history fields each get a full-width row only when
                            ' present, in a fixed order.
                            If Not IsDBNull(drKey("ANC_MEDICALHIST")) Then
                                sbPageHTML.AppendLine("<tr>")
                                sbPageHTML.AppendLine("<td>Medical History</td>")
                                sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("ANC_MEDICALHIST")) & "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(drKey("ANC_AANEMIA")) Then
                                sbPageHTML.AppendLine("<tr>")
                                sbPageHTML.AppendLine("<td>Aanemia</td>")
                                sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("ANC_AANEMIA")) & "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(drKey("ANC_UTI")) Then
                                sbPageHTML.AppendLine("<tr>")
                                sbPageHTML.AppendLine("<td>UTI</td>")
                                sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("ANC_UTI")) & "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(drKey("ANC_TORCHINFEC")) Then
                                sbPageHTML.AppendLine("<tr>")
                                sbPageHTML.AppendLine("<td>Torch Infections</td>")
                                sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("ANC_TORCHINFEC")) & "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            End If
                            If Not IsDBNull(drKey("ANC_OTHERS")) Then
                                sbPageHTML.AppendLine("<tr>")
                                sbPageHTML.AppendLine("<td>Others</td>")
                                sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("ANC_OTHERS")) & "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            End If
                            If Not IsDBNull(drKey("MICTURITION")) Then
                                sbPageHTML.AppendLine("<tr>")
                                sbPageHTML.AppendLine("<td>Micturition</td>")
                                sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("MICTURITION")) & "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            End If
                            If Not IsDBNull(drKey("bowels")) Then
                                sbPageHTML.AppendLine("<tr>")
                                sbPageHTML.AppendLine("<td>bowels</td>")
                                sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("bowels")) & "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            End If
                            If Not IsDBNull(drKey("FLOW")) Then
                                sbPageHTML.AppendLine("<tr>")
                                sbPageHTML.AppendLine("<td>Flow</td>")
                                sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("FLOW")) & "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            End If
                            If Not IsDBNull(drKey("DYMENO")) Then
                                sbPageHTML.AppendLine("<tr>")
                                sbPageHTML.AppendLine("<td>Dymenorhoea</td>")
                                sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("DYMENO")) & "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            End If

                            ' For the three bleeding flags, 'Y' prints Yes and any other non-null
                            ' value prints No. DBNull omits the row.
                            If Not IsDBNull(drKey("IMB")) Then

                                sbPageHTML.AppendLine("<tr>")
                                sbPageHTML.AppendLine("<td>" & "Inter Menstrual Bleeding" & "</td>")
                                If drKey("IMB") = "Y" Then
                                    sbPageHTML.AppendLine("<td colspan='3'>" + ": " + "Yes" + "</td>")
                                Else
                                    sbPageHTML.AppendLine("<td colspan='3'>: " + "No" + "</td>")
                                End If
                                sbPageHTML.AppendLine("</tr>")

                            End If
                            If Not IsDBNull(drKey("PCB")) Then
                                sbPageHTML.AppendLine("<tr>")
                                sbPageHTML.AppendLine("<td>" & "Post Coital Bleeding" & "</td>")
                                If drKey("PCB") = "Y" Then
                                    sbPageHTML.AppendLine("<td colspan='3'>" + ": " + "Yes" + "</td>")
                                Else
                                    sbPageHTML.AppendLine("<td colspan='3'>: " + "No" + "</td>")
                                End If
                                sbPageHTML.AppendLine("</tr>")
                            End If
                            If Not IsDBNull(drKey("PMB")) Then
                                sbPageHTML.AppendLine("<tr>")
                                sbPageHTML.AppendLine("<td>" & "Post Menopausal Bleeding" & "</td>")
                                If drKey("PMB") = "Y" Then
                                    sbPageHTML.AppendLine("<td colspan='3'>" + ": " + "Yes" + "</td>")
                                Else
                                    sbPageHTML.AppendLine("<td colspan='3'>: " + "No" + "</td>")
                                End If
                                sbPageHTML.AppendLine("</tr>")
                            End If

                            ' bShowPhysical is reused as a plain 'section has content' flag for
                            ' the ultrasound, delivery assessment and discussion sections. It is
                            ' reset before each one.
                            Dim bShowPhysical As Boolean = False

                            ' The Physical Exam title and its organ rows are always written.
                            ' Unlike the later sections, nothing can make them disappear.
                            sbPageHTML.AppendLine("<tr>")
                            sbPageHTML.AppendLine("<td colspan='4' style='color: rgb(36, 36, 240); font-size: larger;font-weight: bold;'>Physical Exam</td>")
                            sbPageHTML.AppendLine("</tr>")
                            ' The examination date is encoded as stored, without GetDateString,
                            ' unlike the card layout's UPT date.
                            If Not IsDBNull(drKey("AND_PHYEXAMDATE")) Then
                                sbPageHTML.AppendLine("<tr>")
                                sbPageHTML.AppendLine("<td>Physical Examination Date</td>")
                                sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("AND_PHYEXAMDATE")) & "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            End If
                            sbPageHTML.AppendLine("<tr>")
                            sbPageHTML.AppendLine("<td>head/Neck/Thyroid</td>")
                            ' Each organ flag works the same way. 'Y' prints the matching _REM
                            ' remark, and DBNull or any other value prints ':Normal'. PE_HEAD 'Y'
                            ' with a remark prints that remark, while 'N' prints ':Normal'.
                            If Not IsDBNull(drKey("PE_HEAD")) AndAlso drKey("PE_HEAD") = "Y" Then
                                sbPageHTML.AppendLine("<td colspan='3'>" & ":" & HttpUtility.HtmlEncode(drKey("PE_HEAD_REM")) & "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            Else
                                sbPageHTML.AppendLine("<td colspan='3'>" + ":Normal" + "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            End If

                            sbPageHTML.AppendLine("<tr>")
                            sbPageHTML.AppendLine("<td>ENT</td>")
                            If Not IsDBNull(drKey("PE_ENT")) AndAlso drKey("PE_ENT") = "Y" Then
                                sbPageHTML.AppendLine("<td colspan='3'>" & " :" & HttpUtility.HtmlEncode(drKey("PE_ENT_REM")) & "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            Else
                                sbPageHTML.AppendLine("<td colspan='3'>" + ":Normal" + "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            End If

                            sbPageHTML.AppendLine("<tr>")
                            sbPageHTML.AppendLine("<td>Teeth</td>")
                            If Not IsDBNull(drKey("PE_TEETH")) AndAlso drKey("PE_TEETH") = "Y" Then
                                sbPageHTML.AppendLine("<td colspan='3'>" & ":" & HttpUtility.HtmlEncode(drKey("PE_TEETH_REM")) & "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            Else
                                sbPageHTML.AppendLine("<td colspan='3'>" + ":Normal" + "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            End If

                            sbPageHTML.AppendLine("<tr>")
                            sbPageHTML.AppendLine("<td>Breast/Nipple</td>")
                            If Not IsDBNull(drKey("PE_BREAST")) AndAlso drKey("PE_BREAST") = "Y" Then
                                sbPageHTML.AppendLine("<td colspan='3'>" & ": " & HttpUtility.HtmlEncode(drKey("PE_BREAST_REM")) & "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            Else
                                sbPageHTML.AppendLine("<td colspan='3'>" + ":Normal" + "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            End If


                            sbPageHTML.AppendLine("<tr>")
                            sbPageHTML.AppendLine("<td>Respiratory System</td>")
                            If Not IsDBNull(drKey("PE_RESP")) AndAlso drKey("PE_RESP") = "Y" Then
                                sbPageHTML.AppendLine("<td colspan='3'>" & ":" & HttpUtility.HtmlEncode(drKey("PE_RESP_REM")) & "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            Else
                                sbPageHTML.AppendLine("<td colspan='3'>" + ":Normal" + "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            End If

                            sbPageHTML.AppendLine("<tr>")
                            sbPageHTML.AppendLine("<td>Abdomen</td>")
                            If Not IsDBNull(drKey("PE_ABDOMEN")) AndAlso drKey("PE_ABDOMEN") = "Y" Then
                                sbPageHTML.AppendLine("<td colspan='3'>" & ": " & HttpUtility.HtmlEncode(drKey("PE_ABDOMEN_REM")) & "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            Else
                                sbPageHTML.AppendLine("<td colspan='3'>" + ":Normal" + "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            End If

                            sbPageHTML.AppendLine("<tr>")
                            sbPageHTML.AppendLine("<td>Cytology</td>")
                            If Not IsDBNull(drKey("PE_CYTOLOGY")) AndAlso drKey("PE_CYTOLOGY") = "Y" Then
                                sbPageHTML.AppendLine("<td colspan='3'>" & " :" & HttpUtility.HtmlEncode(drKey("PE_CYTOLOGY_REM")) & "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            Else
                                sbPageHTML.AppendLine("<td colspan='3'>" + ":Normal" + "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            End If

                            sbPageHTML.AppendLine("<tr>")
                            sbPageHTML.AppendLine("<td>Neurology</td>")
                            If Not IsDBNull(drKey("PE_NEURO")) AndAlso drKey("PE_NEURO") = "Y" Then
                                sbPageHTML.AppendLine("<td colspan='3'>" & ": " & HttpUtility.HtmlEncode(drKey("PE_NEURO_REM")) & "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            Else
                                sbPageHTML.AppendLine("<td colspan='3'>" + ":Normal" + "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            End If

                            sbPageHTML.AppendLine("<tr>")
                            sbPageHTML.AppendLine("<td>Heart/Vascular</td>")
                            If Not IsDBNull(drKey("PE_HEART")) AndAlso drKey("PE_HEART") = "Y" Then
                                sbPageHTML.AppendLine("<td colspan='3'>" & " :" & HttpUtility.HtmlEncode(drKey("PE_HEART_REM")) & "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            Else
                                sbPageHTML.AppendLine("<td colspan='3'>" + ":Normal" + "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            End If

                            ' The pelvic exam rows use the same 'Y' means show remark, otherwise
                            ' ':Normal' rule.
                            sbPageHTML.AppendLine("<tr>")
                            sbPageHTML.AppendLine("<td colspan='4' style='color: rgb(36, 36, 240); font-size: larger;font-weight: bold;'>Pelvic Examination</td>")
                            sbPageHTML.AppendLine("</tr>")

                            sbPageHTML.AppendLine("<tr>")
                            sbPageHTML.AppendLine("<td>Vulva</td>")
                            ' The 'Vulva' label reads the PE_PELVIS flag and its PE_PELVIS_REM
                            ' remark.
                            If Not IsDBNull(drKey("PE_PELVIS")) AndAlso drKey("PE_PELVIS") = "Y" Then
                                sbPageHTML.AppendLine("<td colspan='3'>" & ": " & HttpUtility.HtmlEncode(drKey("PE_PELVIS_REM")) & "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            Else
                                sbPageHTML.AppendLine("<td colspan='3'>" + ":Normal" + "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            End If
                            sbPageHTML.AppendLine("<tr>")
                            sbPageHTML.AppendLine("<td>Vagina</td>")
                            If Not IsDBNull(drKey("PE_VAGINA")) AndAlso drKey("PE_VAGINA") = "Y" Then
                                sbPageHTML.AppendLine("<td colspan='3'>" & " :" & HttpUtility.HtmlEncode(drKey("PE_VAGINA_REM")) & "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            Else
                                sbPageHTML.AppendLine("<td colspan='3'>" + ":Normal" + "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            End If
                            sbPageHTML.AppendLine("<tr>")
                            sbPageHTML.AppendLine("<td>Fornices</td>")
                            If Not IsDBNull(drKey("PE_FORNICES")) AndAlso drKey("PE_FORNICES") = "Y" Then
                                sbPageHTML.AppendLine("<td colspan='3'>" & ": " & HttpUtility.HtmlEncode(drKey("PE_FORNICES_REM")) & "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            Else
                                sbPageHTML.AppendLine("<td colspan='3'>" + ":Normal" + "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            End If
                            sbPageHTML.AppendLine("<tr>")
                            sbPageHTML.AppendLine("<td>Uterus</td>")
                            If Not IsDBNull(drKey("PE_UTERUS")) AndAlso drKey("PE_UTERUS") = "Y" Then
                                sbPageHTML.AppendLine("<td colspan='3'>" & " :" & HttpUtility.HtmlEncode(drKey("PE_UTERUS_REM")) & "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            Else
                                sbPageHTML.AppendLine("<td colspan='3'>" + ":Normal" + "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            End If

                            sbPageHTML.AppendLine("<tr>")
                            sbPageHTML.AppendLine("<td>Cervix</td>")
                            If Not IsDBNull(drKey("PE_CERVIX")) AndAlso drKey("PE_CERVIX") = "Y" Then
                                sbPageHTML.AppendLine("<td colspan='3'>" & ":" & HttpUtility.HtmlEncode(drKey("PE_CERVIX_REM")) & "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            Else
                                sbPageHTML.AppendLine("<td colspan='3'>" + ":Normal" + "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            End If

                            sbPageHTML.AppendLine("<tr>")
                            sbPageHTML.AppendLine("<td>Adnexa</td>")
                            If Not IsDBNull(drKey("PE_ADNEXA")) AndAlso drKey("PE_ADNEXA") = "Y" Then
                                sbPageHTML.AppendLine("<td colspan='3'>" & ":" & HttpUtility.HtmlEncode(drKey("PE_ADNEXA_REM")) & "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            Else
                                sbPageHTML.AppendLine("<td colspan='3'>" + ":Normal" + "</td>")
                                sbPageHTML.AppendLine("</tr>")
                            End If

                            'US
                            bShowPhysical = False
                            ' The ultrasound title appears when any of 23 columns has a value. The
                            ' body below tests exactly the same 23, so a new ultrasound field must
                            ' be added to both lists.
                            If Not IsDBNull(drKey("US_DATE")) Then bShowPhysical = True
                            If Not IsDBNull(drKey("US_GESTAGE")) Then bShowPhysical = True
                            If Not IsDBNull(drKey("US_AMNOFLUID")) Then bShowPhysical = True
                            If Not IsDBNull(drKey("US_PRESENTATION")) Then bShowPhysical = True
                            If Not IsDBNull(drKey("ANC_MATURITY")) Then bShowPhysical = True
                            If Not IsDBNull(drKey("US_PLASANTA")) Then bShowPhysical = True
                            If Not IsDBNull(drKey("US_BPD")) Then bShowPhysical = True
                            If Not IsDBNull(drKey("US_FL")) Then bShowPhysical = True
                            If Not IsDBNull(drKey("US_AC")) Then bShowPhysical = True
                            If Not IsDBNull(drKey("US_EFW")) Then bShowPhysical = True
                            If Not IsDBNull(drKey("US_CRL")) Then bShowPhysical = True
                            If Not IsDBNull(drKey("US_PL")) Then bShowPhysical = True
                            If Not IsDBNull(drKey("US_GS")) Then bShowPhysical = True
                            If Not IsDBNull(drKey("US_YS")) Then bShowPhysical = True
                            If Not IsDBNull(drKey("US_NT")) Then bShowPhysical = True
                            If Not IsDBNull(drKey("US_HC")) Then bShowPhysical = True
                            If Not IsDBNull(drKey("US_AFI")) Then bShowPhysical = True
                            If Not IsDBNull(drKey("US_FH")) Then bShowPhysical = True
                            If Not IsDBNull(drKey("ANC_DOPPLER")) Then bShowPhysical = True
                            If Not IsDBNull(drKey("ANC_RATIO")) Then bShowPhysical = True
                            If Not IsDBNull(drKey("ANC_ECTOPIC")) Then bShowPhysical = True
                            If Not IsDBNull(drKey("US_COMMENTS")) Then bShowPhysical = True
                            If Not IsDBNull(drKey("US_GENDER")) Then bShowPhysical = True
                            If bShowPhysical = True Then
                                sbPageHTML.AppendLine("<tr>")
                                sbPageHTML.AppendLine("<td colspan='4' style='color: rgb(36, 36, 240); font-size: larger;font-weight: bold;'>Ultra Sound</td>")
                                sbPageHTML.AppendLine("</tr>")

                                ' Each ultrasound value gets its own full-width row only when
                                ' non-null; values are encoded as stored.
                                If Not IsDBNull(drKey("US_DATE")) Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Ultra Sound Date</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("US_DATE")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If

                                If Not IsDBNull(drKey("US_GESTAGE")) Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Gest age</td>")
                                    ' Only US_GESTAGE is checked. The duration and days columns
                                    ' are appended as they are, so values A, B and C print as ': A
                                    ' B C Days'.
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("US_GESTAGE")) & " " & HttpUtility.HtmlEncode(drKey("US_AGEDURATION")) & " " & HttpUtility.HtmlEncode(drKey("US_GESTAGEDAYS")) & " Days</td>")
                                    sbPageHTML.AppendLine("</tr>")

                                End If
                                If Not IsDBNull(drKey("US_AMNOFLUID")) Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Amnotic fluid</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("US_AMNOFLUID")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("US_PRESENTATION")) Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Presentations</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("US_PRESENTATION")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                ' ANC_MATURITY appears here as 'Maturity' as well as counting
                                ' toward the section flag.
                                If Not IsDBNull(drKey("ANC_MATURITY")) Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Maturity</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("ANC_MATURITY")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("US_PLASANTA")) Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Placenta</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("US_PLASANTA")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("US_BPD")) Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>BPD</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("US_BPD")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("US_FL")) Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>FL</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("US_FL")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("US_AC")) Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>AC</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("US_AC")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If

                                If Not IsDBNull(drKey("US_EFW")) Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>EFW</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("US_EFW")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("US_CRL")) Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>CRL</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("US_CRL")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("US_PL")) Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>PL</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("US_PL")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("US_GS")) Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>GS</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("US_GS")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("US_YS")) Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>YS</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("US_YS")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("US_NT")) Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>NT</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("US_NT")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("US_HC")) Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>HC</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("US_HC")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("US_AFI")) Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>AFI</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("US_AFI")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("US_FH")) Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>FH</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("US_FH")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("ANC_DOPPLER")) Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Doppler</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("ANC_DOPPLER")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("ANC_RATIO")) Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Ratio's</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("ANC_RATIO")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("ANC_ECTOPIC")) Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Ectopic</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("ANC_ECTOPIC")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("US_COMMENTS")) Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Comments</td>")
                                    ' Comments and the gender description use the wrapping styles
                                    ' for long free text.
                                    sbPageHTML.AppendLine("<td colspan='3' style='word-wrap: break-word; text-overflow: ellipsis;white-space: pre-wrap;word-break: break-all;'>: " & HttpUtility.HtmlEncode(drKey("US_COMMENTS")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("US_GENDER")) Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Gender Description</td>")
                                    sbPageHTML.AppendLine("<td colspan='3' style='word-wrap: break-word; text-overflow: ellipsis;white-space: pre-wrap;word-break: break-all;'>: " & HttpUtility.HtmlEncode(drKey("US_GENDER")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If

                            End If

                            '36 Weeks Delivery Assessment
                            bShowPhysical = False
                            ' The delivery assessment block appears when any of its four columns
                            ' has a value.
                            If Not IsDBNull(drKey("DA_ASSESS")) Then bShowPhysical = True
                            If Not IsDBNull(drKey("AND_PELVICASESDATE")) Then bShowPhysical = True
                            If Not IsDBNull(drKey("DA_ANTENOTES")) Then bShowPhysical = True
                            If Not IsDBNull(drKey("DA_GENETIC")) Then bShowPhysical = True
                            If bShowPhysical = True Then
                                sbPageHTML.AppendLine("<tr>")
                                sbPageHTML.AppendLine("<td colspan='4' style='color: rgb(36, 36, 240); font-size: larger;font-weight: bold;'>36 Weeks Delivery Assessment</td>")
                                sbPageHTML.AppendLine("</tr>")

                                If Not IsDBNull(drKey("DA_ASSESS")) Then
                                    Dim assessemnt As String = ""
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>36-37 weeks delivery assessment</td>")
                                    ' Single-letter codes map to fixed text: 'S' to Expect SVD,
                                    ' 'T' to Trial of labour, 'E' to Elective-CS. Any other
                                    ' non-null value, for example 'X', prints Repeat-CS.
                                    If drKey("DA_ASSESS") = "S" Then
                                        assessemnt = "Expect SVD"
                                    ElseIf drKey("DA_ASSESS") = "T" Then
                                        assessemnt = "Trial of labour"
                                    ElseIf drKey("DA_ASSESS") = "E" Then
                                        assessemnt = "Elective-CS"
                                    Else
                                        assessemnt = "Repeat-CS"
                                    End If

                                    ' The assessment text is one of the four fixed strings above,
                                    ' so it is written without encoding.
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & assessemnt & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("AND_PELVICASESDATE")) Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Pelvic assesssment date</td>")
                                    ' The pelvic assessment date is encoded as stored, without
                                    ' date formatting.
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("AND_PELVICASESDATE")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("DA_ANTENOTES")) Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Antenatal Notes</td>")
                                    sbPageHTML.AppendLine("<td colspan='3' style='word-wrap: break-word; text-overflow: ellipsis;white-space: pre-wrap;word-break: break-all;'>: " & HttpUtility.HtmlEncode(drKey("DA_ANTENOTES")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("DA_GENETIC")) Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Genetic Counselling</td>")
                                    sbPageHTML.AppendLine("<td colspan='3' style='word-wrap: break-word; text-overflow: ellipsis;white-space: pre-wrap;word-break: break-all;'>: " & HttpUtility.HtmlEncode(drKey("DA_GENETIC")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                            End If

                            bShowPhysical = False
                            ' Discussion Topics appears when any of 25 flags equals 'Y'. A DBNull
                            ' or non-'Y' flag neither counts nor prints. The row code below tests
                            ' the same 25 flags, so a new topic must be added in both places.
                            If Not IsDBNull(drKey("DT_SMOKE")) AndAlso drKey("DT_SMOKE") = "Y" Then bShowPhysical = True
                            If Not IsDBNull(drKey("DT_ALCOHOL")) AndAlso drKey("DT_ALCOHOL") = "Y" Then bShowPhysical = True
                            If Not IsDBNull(drKey("DT_DRUG")) AndAlso drKey("DT_DRUG") = "Y" Then bShowPhysical = True
                            If Not IsDBNull(drKey("DT_WORKPLAN")) AndAlso drKey("DT_WORKPLAN") = "Y" Then bShowPhysical = True
                            If Not IsDBNull(drKey("DT_EXERCISE")) AndAlso drKey("DT_EXERCISE") = "Y" Then bShowPhysical = True
                            If Not IsDBNull(drKey("DT_COITUS")) AndAlso drKey("DT_COITUS") = "Y" Then bShowPhysical = True
                            If Not IsDBNull(drKey("DT_REST")) AndAlso drKey("DT_REST") = "Y" Then bShowPhysical = True
                            If Not IsDBNull(drKey("DT_TRAVEL")) AndAlso drKey("DT_TRAVEL") = "Y" Then bShowPhysical = True
                            If Not IsDBNull(drKey("DT_PREMATURE")) AndAlso drKey("DT_PREMATURE") = "Y" Then bShowPhysical = True
                            If Not IsDBNull(drKey("DT_PREGNANCY")) AndAlso drKey("DT_PREGNANCY") = "Y" Then bShowPhysical = True
                            If Not IsDBNull(drKey("DT_PRENATAL")) AndAlso drKey("DT_PRENATAL") = "Y" Then bShowPhysical = True
                            If Not IsDBNull(drKey("DT_DENTAL")) AndAlso drKey("DT_DENTAL") = "Y" Then bShowPhysical = True
                            If Not IsDBNull(drKey("ANC_RSKJVD")) AndAlso drKey("ANC_RSKJVD") = "Y" Then bShowPhysical = True
                            If Not IsDBNull(drKey("DT_BREASTFEED")) AndAlso drKey("DT_BREASTFEED") = "Y" Then bShowPhysical = True
                            If Not IsDBNull(drKey("DT_NUTRITION")) AndAlso drKey("DT_NUTRITION") = "Y" Then bShowPhysical = True
                            If Not IsDBNull(drKey("DT_DIET")) AndAlso drKey("DT_DIET") = "Y" Then bShowPhysical = True
                            If Not IsDBNull(drKey("DT_BREASTCARE")) AndAlso drKey("DT_BREASTCARE") = "Y" Then bShowPhysical = True
                            If Not IsDBNull(drKey("DT_FMCOUNTS")) AndAlso drKey("DT_FMCOUNTS") = "Y" Then bShowPhysical = True
                            If Not IsDBNull(drKey("DT_PAINRELIEF")) AndAlso drKey("DT_PAINRELIEF") = "Y" Then bShowPhysical = True
                            If Not IsDBNull(drKey("DT_DELIVERYTYPE")) AndAlso drKey("DT_DELIVERYTYPE") = "Y" Then bShowPhysical = True
                            If Not IsDBNull(drKey("DT_LABOURSUPP")) AndAlso drKey("DT_LABOURSUPP") = "Y" Then bShowPhysical = True
                            If Not IsDBNull(drKey("DT_EARLYDISCHARGE")) AndAlso drKey("DT_EARLYDISCHARGE") = "Y" Then bShowPhysical = True
                            If Not IsDBNull(drKey("DT_CIRCUM")) AndAlso drKey("DT_CIRCUM") = "Y" Then bShowPhysical = True
                            If Not IsDBNull(drKey("DT_ROOM")) AndAlso drKey("DT_ROOM") = "Y" Then bShowPhysical = True
                            If Not IsDBNull(drKey("ANC_DTOTHER")) AndAlso drKey("ANC_DTOTHER") = "Y" Then bShowPhysical = True
                            If bShowPhysical = True Then

                                sbPageHTML.AppendLine("<tr>")
                                sbPageHTML.AppendLine("<td colspan='4' style='color: rgb(36, 36, 240); font-size: larger;font-weight: bold;'>Discussion Topics</td>")
                                sbPageHTML.AppendLine("</tr>")

                                ' Each topic shows its remark column, named after the flag with
                                ' 'REM' appended.
                                If Not IsDBNull(drKey("DT_SMOKE")) AndAlso drKey("DT_SMOKE") = "Y" Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Smoking</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("DT_SMOKEREM")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("DT_ALCOHOL")) AndAlso drKey("DT_ALCOHOL") = "Y" Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Alcohol</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>:" & HttpUtility.HtmlEncode(drKey("DT_ALCOHOLREM")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("DT_DRUG")) AndAlso drKey("DT_DRUG") = "Y" Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Drug use</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("DT_DRUGREM")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("DT_WORKPLAN")) AndAlso drKey("DT_WORKPLAN") = "Y" Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Work plan</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("DT_WORKPLANREM")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("DT_EXERCISE")) AndAlso drKey("DT_EXERCISE") = "Y" Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Exercise</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'> :" & HttpUtility.HtmlEncode(drKey("DT_EXERCISEREM")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("DT_COITUS")) AndAlso drKey("DT_COITUS") = "Y" Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Coitus</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("DT_COITUSREM")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("DT_REST")) AndAlso drKey("DT_REST") = "Y" Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Rest</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("DT_RESTREM")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("DT_TRAVEL")) AndAlso drKey("DT_TRAVEL") = "Y" Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Travel</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'> :" & HttpUtility.HtmlEncode(drKey("DT_TRAVELREM")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("DT_PREMATURE")) AndAlso drKey("DT_PREMATURE") = "Y" Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Premature labour</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'> :" & HttpUtility.HtmlEncode(drKey("DT_PREMATUREREM")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("DT_PREGNANCY")) AndAlso drKey("DT_PREGNANCY") = "Y" Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Pregnancy Complications</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("DT_PREGNANCYREM")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("DT_PRENATAL")) AndAlso drKey("DT_PRENATAL") = "Y" Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Prenatal classes</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("DT_PRENATALREM")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("DT_DENTAL")) AndAlso drKey("DT_DENTAL") = "Y" Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Dental care</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("DT_DENTALREM")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                ' The 'Risk of IVD' label reads ANC_RSKJVD and its remark
                                ' ANC_RSKJVDREM.
                                If Not IsDBNull(drKey("ANC_RSKJVD")) AndAlso drKey("ANC_RSKJVD") = "Y" Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Risk of IVD</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'> :" & HttpUtility.HtmlEncode(drKey("ANC_RSKJVDREM")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("DT_BREASTFEED")) AndAlso drKey("DT_BREASTFEED") = "Y" Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Breast feeding</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>:" & HttpUtility.HtmlEncode(drKey("DT_BREASTFEEDREM")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("DT_NUTRITION")) AndAlso drKey("DT_NUTRITION") = "Y" Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Nutrition</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("DT_NUTRITIONREM")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("DT_DIET")) AndAlso drKey("DT_DIET") = "Y" Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Diet</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'> :" & HttpUtility.HtmlEncode(drKey("DT_DIETREM")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("DT_BREASTCARE")) AndAlso drKey("DT_BREASTCARE") = "Y" Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Breast care</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("DT_BREASTCAREREM")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("DT_FMCOUNTS")) AndAlso drKey("DT_FMCOUNTS") = "Y" Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>FM Counts</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'> :" & HttpUtility.HtmlEncode(drKey("DT_FMCOUNTSREM")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("DT_PAINRELIEF")) AndAlso drKey("DT_PAINRELIEF") = "Y" Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Pain relief</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("DT_PAINRELIEFREM")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("DT_DELIVERYTYPE")) AndAlso drKey("DT_DELIVERYTYPE") = "Y" Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Delivery type</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'> :" & HttpUtility.HtmlEncode(drKey("DT_DELIVERYTYPEREM")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("DT_LABOURSUPP")) AndAlso drKey("DT_LABOURSUPP") = "Y" Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Labour support</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("DT_LABOURSUPPREM")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("DT_EARLYDISCHARGE")) AndAlso drKey("DT_EARLYDISCHARGE") = "Y" Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Early discharge</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("DT_EARLYDISCHARGEREM")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("DT_CIRCUM")) AndAlso drKey("DT_CIRCUM") = "Y" Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Circumcision</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>:" & HttpUtility.HtmlEncode(drKey("DT_CIRCUMREM")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(drKey("DT_ROOM")) AndAlso drKey("DT_ROOM") = "Y" Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Room -in</td>")
                                    sbPageHTML.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drKey("DT_ROOMREM")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                                ' The remark for ANC_DTOTHER is read from ANC_DTOTHERSREM, which
                                ' breaks the flag-plus-'REM' naming used by the other topics.
                                If Not IsDBNull(drKey("ANC_DTOTHER")) AndAlso drKey("ANC_DTOTHER") = "Y" Then
                                    sbPageHTML.AppendLine("<tr>")
                                    sbPageHTML.AppendLine("<td>Others</td>")
                                    sbPageHTML.AppendLine("<td colspan='3' style='word-wrap: break-word; text-overflow: ellipsis;white-space: pre-wrap;word-break: break-all;'>:" & HttpUtility.HtmlEncode(drKey("ANC_DTOTHERSREM")) & "</td>")
                                    sbPageHTML.AppendLine("</tr>")
                                End If
                            End If

                            ' Closes the detailed notes table and its wrappers, in the same order
                            ' they were opened at the start of this section.
                            sbPageHTML.AppendLine("</table>")
                            sbPageHTML.AppendLine("</div>")
                            sbPageHTML.AppendLine("</div>")
                            sbPageHTML.AppendLine("</td>")
                            sbPageHTML.AppendLine("</tr>")

                        End If
                        ' The notes rows are cleared at the end of each visit. The next
                        ' iteration's first query then replaces the variable anyway.
                        dtAntenatalDetails.Clear()
                    Next
                    ' The outer table is closed and returned only after every visit block is
                    ' complete.
                    sbPageHTML.AppendLine("</table>")
                    DateWiseSearch = sbPageHTML.ToString
                End If
            End If
        Catch ex As Exception
            ' Logs under this method's name with the message and the request's raw URL, the same
            ' format used by LoadPreviousVisits.
            objGen.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & _
                      " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            ' Any exception discards the partly built HTML and returns Nothing. The client
            ' receives a null result, not an error page.
            Return Nothing
        End Try

    End Function

End Class
