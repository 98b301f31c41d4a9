Imports Xunit

''' <summary>
''' The page method DateWiseSearch: the date-wise summary ("N") and the antenatal card ("Y").
''' </summary>
<Collection("site")>
Public Class DateWiseSearchTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own doctor and patient
    ''' codes, and one test's rows never reach another test's search.
    ''' </summary>
    Private ReadOnly doCode As String = AddDoctor("Dr.", "Asha Menon")
    Private ReadOnly ptNo As String = NewCode()

    ''' <summary>Two visits in the last 60 days, at 5 and 20 days, and one outside them, at 200 days.</summary>
    Private Sub AddThreeVisits()
        ' One blood group serves all three visits; its code carries the run prefix, so
        ' DeleteRunData removes it.
        Dim bgCode As String = CStr(Insert("blood_groups", "bgc_code", NewCode(), "bgc_alias", "B+ve"))
        For Each daysAgo As Integer In {5, 20, 200}
            ' Each value ends in its visit's days-ago count, so an assertion can tell the visits
            ' apart; "Course200", for example, marks the visit outside the range.
            Dim key As Integer = AddVisit(ptNo, doCode, daysAgo, Day(daysAgo), "lmp", Day(150), "edd", Day(-130), "gravida", 2, "para", 1,
                                          "anc_husname", "Husband" & daysAgo, "bg_code", bgCode, "anc_usg1", "Scan" & daysAgo,
                                          "anc_medicalhist", "Asthma" & daysAgo, "anc_review", "Review" & daysAgo)
            ' The "<" and "&" in the comment check that the page HTML-encodes note text ("&lt;",
            ' "&amp;").
            Insert("antenatal_course", "opn_key", key, "ac_slno", 1, "ac_date", Text(Day(daysAgo)), "ac_weight", 60, "ac_comm", "Course" & daysAgo & " BP < 140/90 & no oedema")
            Insert("prev_pregnancies", "opn_key", key, "pp_year", 2020, "pp_gender", "F", "pp_deltype", "Delivery" & daysAgo, "pp_comments", "Born at 36 weeks & < 2.5 kg")
            Insert("obstetric_remarks", "opn_key", key, "ord_date", Text(Day(daysAgo)), "orc_haemoglobin", "Hb" & daysAgo)
            ' ip_no is set to daysAgo, the same number AddVisit stored for the visit, so the
            ' lookup by ip_no, patient and doctor finds this consultation for that visit.
            Insert("op_consultations", "ip_no", daysAgo, "pt_no", ptNo, "do_code", doCode, "other_diagnosis", "Diagnosis" & daysAgo)
        Next
    End Sub

    Private Function Search(ByVal showAntenatalCard As String, Optional ByVal fromDate As String = Nothing, Optional ByVal type As String = "") As String
        ' By default the range runs from 60 days ago to today, so the visits at 5 and 20 days fall
        ' inside it and the one at 200 days falls outside.
        Return DateWiseSearch(ptNo, doCode, If(fromDate, Text(Day(60))), Text(Day(0)), type, showAntenatalCard)
    End Function

    ''' <summary>Both visits in range show, latest first, with the parts given; the one outside does not.</summary>
    Private Sub AssertShowsTheVisitsInRange(ByVal showAntenatalCard As String, ByVal ParamArray parts() As String)
        AddThreeVisits()
        Dim html As String = Search(showAntenatalCard)
        ' The index of the 5-day date must lie between 0 and one less than the index of the 20-day
        ' date. That fails if the 5-day date is missing (-1) or comes after the 20-day date, so it
        ' proves latest first.
        Assert.InRange(html.IndexOf(Text(Day(5))), 0, html.IndexOf(Text(Day(20))) - 1)
        Assert.DoesNotContain(Text(Day(200)), html)
        Assert.DoesNotContain("Course200", html)
        For Each part As String In parts
            Assert.Contains(part, html)
        Next
    End Sub

    <Fact>
    Public Sub Summary_ShowsEachVisitInTheRange_LatestFirst()
        AssertShowsTheVisitsInRange("N", "<h4>Diagnosis</h4>", "Diagnosis5", "Previous Pregnancies", "Delivery20", "Born at 36 weeks &amp; &lt; 2.5 kg", "Antenatal Courses", "Course5",
                                    "Antenatal Notes", ": " & Text(Day(150)), "Gest.age(D)", "Liquor status", "Signature")
    End Sub

    <Fact>
    Public Sub Card_ShowsEachVisitInTheRange_LatestFirst()
        AssertShowsTheVisitsInRange("Y", "Husband5", "Husband20", "Blood Group</td>" & Environment.NewLine & "<td>: B+ve", "PAST OBSTETRIC HISTORY",
                                    "Scan5", "PAST MEDICAL/SURGICAL HISTORY", "Asthma20", "Obstetrics Remarks", "Hb5", "Review20", "Antenatal Courses", "Course20 BP &lt; 140/90 &amp; no oedema")
    End Sub

    <Fact>
    Public Sub AnEmptyOrUnreadableDate_LeavesNoBound()
        AddThreeVisits()
        ' An empty from date, an empty to date and unreadable text each become Date.MinValue,
        ' which is bound as NULL and leaves that bound open, so the 200-day visit shows.
        Assert.Contains(Text(Day(200)), DateWiseSearch(ptNo, doCode, "", Text(Day(0)), "", "N"))
        Assert.Contains(Text(Day(200)), DateWiseSearch(ptNo, doCode, Text(Day(60)), "", "", "Y"))
        Assert.Contains(Text(Day(200)), Search("N", "not a date"))
    End Sub

    <Fact>
    Public Sub APatientWithNoVisits_GetsNull()
        ' With no visits the page method answers null, which DateWiseSearch returns as Nothing.
        Assert.Null(Search("N"))
        Assert.Null(Search("Y"))
    End Sub

    <Fact>
    Public Sub HideColumns_DropsTheColumnsTheCodeNames()
        Dim key As Integer = AddVisit(ptNo, doCode, 1, Day(1))
        Insert("antenatal_course", "opn_key", key, "ac_slno", 1, "ac_gestageu", "GestU", "ac_gestage", "GestD", "acc_liquorstate", "Liquor",
               "ac_odemaft", "Odema", "ac_sign", "Sign", "ac_hrisk", "Risk", "ac_fh", "Heart")
        ' The type HIDECOLUMNS drops the gestational age (D), liquor, oedema, signature and
        ' high-risk columns, headers and values alike, but keeps Gest.age(U) and FHS.
        Dim html As String = Search("N", type:="HIDECOLUMNS")
        For Each hidden As String In {"Gest.age(D)", "GestD", "Liquor status", "Liquor", "Odema.ft", "Odema", "Signature", "Sign", "High Risk", "Risk"}
            Assert.DoesNotContain(hidden, html)
        Next
        For Each shown As String In {"Gest.age(U)", "GestU", "FHS", "Heart"}
            Assert.Contains(shown, html)
        Next
    End Sub

    <Fact>
    Public Sub AVisitWithoutNotes_ShowsItsDateOnly()
        ' This visit has no note columns and no consultation, so only its date row should appear.
        AddVisit(ptNo, doCode, 1, Day(1))
        Dim html As String = Search("N")
        Assert.Contains(Text(Day(1)), html)
        Assert.DoesNotContain("Antenatal Notes", html)
        Assert.DoesNotContain("Diagnosis", html)
    End Sub

    <Fact>
    Public Sub BloodGroup_IsLookedUpByCode()
        AddVisit(ptNo, doCode, 1, Day(1), "bg_code", CStr(Insert("blood_groups", "bgc_code", NewCode(), "bgc_alias", "AB-ve")))
        ' This visit's blood group code has no blood_groups row, so no alias cell follows the
        ' label and the ICT cell comes straight after it.
        AddVisit(ptNo, doCode, 2, Day(2), "bg_code", NewCode())
        Dim html As String = Search("Y")
        Assert.Contains("<td>Blood Group</td>" & Environment.NewLine & "<td>: AB-ve</td>", html)
        Assert.Contains("<td>Blood Group</td>" & Environment.NewLine & "<td  style='width:16%;'>ICT</td>", html)
    End Sub

    <Fact>
    Public Sub DeliveryAssessment_NamesEachCode()
        Dim codes As String() = {"S", "T", "E", "R"}
        For i As Integer = 0 To codes.Length - 1
            ' The visits are 0 to 3 days old, so latest first gives S, T, E, R in that order.
            AddVisit(ptNo, doCode, i, Day(i), "lmp", Day(200), "da_assess", codes(i))
        Next
        Dim html As String = Search("N")
        Dim names As String() = {"Expect SVD", "Trial of labour", "Elective-CS", "Repeat-CS"}
        ' The names are sorted by where they appear and kept only if present, so the equality
        ' needs all four names, each in the order of its visit.
        Assert.Equal(names, names.OrderBy(Function(n) html.IndexOf(": " & n & "</td>")).Where(Function(n) html.Contains(": " & n & "</td>")).ToArray())
    End Sub
End Class
