' Builds and renders an ASP.NET Web Forms page for a summary view with a dark top bar showing date
' and doctor, a date-range search strip with From/To boxes and hidden fields, a visit-dates panel,
' an allergy container and one more hidden field. FrameworkInitialize points the page at a shared
' string resource, then __BuildControlTree creates the five top-level controls and installs
' __Render__control1 as the page's renderer. That renderer writes fixed markup and script from
' consecutive slices of the resource, splices encoded request values into script string literals,
' and renders the five controls by index. The constructor loads the resource and the
' file-dependency list once per application domain into shared fields.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls

Namespace ASP
    ''' <summary>
    ''' Inherits the code-behind class, whose members (spnDate, txtFrom, hidOpnKey and the rest)
    ''' receive the controls built here; IRequiresSessionState makes ASP.NET load read/write session
    ''' state for each request to this page.
    ''' </summary>
    Public Class emr_antenatalsummary_aspx
        Inherits Global.EMR_AntenatalSummary
        Implements System.Web.SessionState.IRequiresSessionState

        ''' <summary>
        ''' Becomes True after the first instance has loaded the shared resource and dependency
        ''' list, so later constructors skip that work.
        ''' </summary>
        Private Shared __initialized As Boolean
        ''' <summary>
        ''' Handle to the page's string resource; every offset/length pair passed to
        ''' CreateResourceBasedLiteralControl and WriteUTF8ResourceString indexes into it.
        ''' </summary>
        Private Shared __stringResource As Object
        ''' <summary>
        ''' Wrapped list of the markup and code-behind paths, registered on each request in
        ''' FrameworkInitialize.
        ''' </summary>
        Private Shared __fileDependencies As Object

        <DebuggerNonUserCode()>
        Public Sub New()
            MyBase.New()
            ' Set on every instance, outside the first-time check, because the virtual path is
            ' per-object state rather than shared.
            Me.AppRelativeVirtualPath = "~/EMR/AntenatalSummary.aspx"
            If Not __initialized Then
                __stringResource = Me.ReadStringResource()
                ' dependencies(1) gives two slots, indexes 0 and 1, one per file listed below.
                Dim dependencies(1) As String
                dependencies(0) = "~/EMR/AntenatalSummary.aspx"
                dependencies(1) = "~/EMR/AntenatalSummary.aspx.vb"
                __fileDependencies = GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
        End Sub

        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                ' False means handlers are not attached by method name (as Page_Load would be), so
                ' the base class must hook its page events itself.
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Each __BuildControl function follows one pattern: create the control, store it in the
        ''' matching inherited member so page code can reach it, set its ID and attributes, add any
        ''' children, and return it to the caller that places it in the tree.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlspnDate() As HtmlGenericControl
            Dim control As New HtmlGenericControl("span")
            spnDate = control
            ' IAttributeAccessor.SetAttribute writes the value as a raw attribute on the rendered
            ' tag, here an inline style.
            CType(control, IAttributeAccessor).SetAttribute("style", "padding-left: 5px; color: white;")
            control.ID = "spnDate"
            Return control
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlspnDocCaption() As HtmlGenericControl
            Dim control As New HtmlGenericControl("span")
            spnDocCaption = control
            control.ID = "spnDocCaption"
            CType(control, IAttributeAccessor).SetAttribute("style", "color: #E0E0E0; font-weight: normal;")
            Dim parser As IParserAccessor = control
            ' Children added through IParserAccessor become the span's content; this one is fixed
            ' caption text, keeping the line break and indentation from the markup.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    Doctor :"))
            Return control
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlspnDoctor() As HtmlGenericControl
            Dim control As New HtmlGenericControl("span")
            spnDoctor = control
            CType(control, IAttributeAccessor).SetAttribute("style", "padding-left: 5px; color: white;")
            control.ID = "spnDoctor"
            Return control
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControltopbar() As HtmlGenericControl
            Dim control As New HtmlGenericControl("div")
            topbar = control
            control.ID = "topbar"
            CType(control, IAttributeAccessor).SetAttribute("class", "LeftRedBox")
            CType(control, IAttributeAccessor).SetAttribute("style", "margin-top: -4px; position: relative;" & vbCrLf & "            background-color: rgb(88, 88, 88);")
            Dim parser As IParserAccessor = control
            ' divTopBarList and capDate are plain literal HTML, not server controls, so no member
            ' refers to them and server code cannot change them.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            <div id=""divTopBarList"" style=""float: left; cursor: pointer; white-space: nowrap;"">" & vbCrLf & "                <span id=""capDate"" style=""color: #E0E0E0; font-weight: normal;"">Date :</span>"))
            parser.AddParsedSubObject(__BuildControlspnDate())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                "))
            parser.AddParsedSubObject(__BuildControlspnDocCaption())
            parser.AddParsedSubObject(__BuildControlspnDoctor())
            ' Takes 1052 characters from offset 0 of the shared resource; the next slice, in
            ' divPeriod, starts at 1052, so slices are laid end to end and changing one length
            ' shifts every later offset.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(0, 1052, True))
            Return control
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllblsummaryon() As HtmlGenericControl
            Dim control As New HtmlGenericControl("label")
            lblsummaryon = control
            control.ID = "lblsummaryon"
            Return control
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllblFrom() As HtmlGenericControl
            Dim control As New HtmlGenericControl("label")
            lblFrom = control
            control.ID = "lblFrom"
            CType(control, IAttributeAccessor).SetAttribute("style", "font-weight: bold; color: rgb(23, 133, 230);")
            Return control
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllblsummaryTo() As HtmlGenericControl
            Dim control As New HtmlGenericControl("label")
            lblsummaryTo = control
            control.ID = "lblsummaryTo"
            Return control
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllblTo() As HtmlGenericControl
            Dim control As New HtmlGenericControl("label")
            lblTo = control
            control.ID = "lblTo"
            CType(control, IAttributeAccessor).SetAttribute("style", "font-weight: bold; color: rgb(23, 133, 230);")
            Return control
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControltxtFrom() As HtmlInputText
            Dim control As New HtmlInputText()
            txtFrom = control
            ' The rendered script reads this box as $("#txtFrom").val() for the from-date, so the
            ' ID must stay unchanged.
            control.ID = "txtFrom"
            CType(control, IAttributeAccessor).SetAttribute("type", "text")
            CType(control, IAttributeAccessor).SetAttribute("style", "width: 90px;")
            Return control
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControltxtTo() As HtmlInputText
            Dim control As New HtmlInputText()
            txtTo = control
            ' Read by the script as $("#txtTo").val() for the to-date.
            control.ID = "txtTo"
            CType(control, IAttributeAccessor).SetAttribute("type", "text")
            CType(control, IAttributeAccessor).SetAttribute("style", "width: 90px;")
            Return control
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhidTreatmentFDate() As HtmlInputHidden
            ' Hidden inputs carry values between server code and the page script by ID; setting
            ' the type attribute again only repeats what HtmlInputHidden renders.
            Dim control As New HtmlInputHidden()
            hidTreatmentFDate = control
            CType(control, IAttributeAccessor).SetAttribute("type", "hidden")
            control.ID = "hidTreatmentFDate"
            Return control
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhidTreatmentTDate() As HtmlInputHidden
            Dim control As New HtmlInputHidden()
            hidTreatmentTDate = control
            CType(control, IAttributeAccessor).SetAttribute("type", "hidden")
            control.ID = "hidTreatmentTDate"
            Return control
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhidOpnKey() As HtmlInputHidden
            Dim control As New HtmlInputHidden()
            ' The script appends this field's value as OPN_KEY in the print-preview URLs it
            ' builds.
            hidOpnKey = control
            CType(control, IAttributeAccessor).SetAttribute("type", "hidden")
            control.ID = "hidOpnKey"
            Return control
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhidmhcode() As HtmlInputHidden
            Dim control As New HtmlInputHidden()
            hidmhcode = control
            CType(control, IAttributeAccessor).SetAttribute("type", "hidden")
            control.ID = "hidmhcode"
            Return control
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhdnPrintRights() As HtmlInputHidden
            Dim control As New HtmlInputHidden()
            hdnPrintRights = control
            CType(control, IAttributeAccessor).SetAttribute("type", "hidden")
            control.ID = "hdnPrintRights"
            Return control
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhidStatus() As HtmlInputHidden
            Dim control As New HtmlInputHidden()
            hidStatus = control
            CType(control, IAttributeAccessor).SetAttribute("type", "hidden")
            control.ID = "hidStatus"
            Return control
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhidVisitSlno() As HtmlInputHidden
            Dim control As New HtmlInputHidden()
            ' The script reads this value into its VisitNo variable.
            hidVisitSlno = control
            CType(control, IAttributeAccessor).SetAttribute("type", "hidden")
            control.ID = "hidVisitSlno"
            Return control
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControldivPeriod() As HtmlGenericControl
            Dim control As New HtmlGenericControl("div")
            divPeriod = control
            control.ID = "divPeriod"
            CType(control, IAttributeAccessor).SetAttribute("style", "height: 30px; box-shadow: 1px 1px 1px 0px #d6d2d2;" & vbCrLf & "            padding: 7px; font-size: 15px; box-sizing: border-box;")
            Dim parser As IParserAccessor = control
            ' lblCapSearch and its wrapping label are literal HTML, so only the four server labels
            ' added next can be changed from code.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            <label style=""vertical-align: super;"">" & vbCrLf & "                <label id=""lblCapSearch"">" & vbCrLf & "                    Datewise Search</label>"))
            parser.AddParsedSubObject(__BuildControllblsummaryon())
            parser.AddParsedSubObject(New LiteralControl("&nbsp;"))
            parser.AddParsedSubObject(__BuildControllblFrom())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                &nbsp;"))
            parser.AddParsedSubObject(__BuildControllblsummaryTo())
            parser.AddParsedSubObject(New LiteralControl("&nbsp;"))
            parser.AddParsedSubObject(__BuildControllblTo())
            ' Slice at 1052 of length 1056 ends at 2108, exactly where the next slice begins.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(1052, 1056, True))
            parser.AddParsedSubObject(__BuildControltxtFrom())
            ' 2108 + 259 = 2367, the start of the following slice.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(2108, 259, True))
            parser.AddParsedSubObject(__BuildControltxtTo())
            ' 2367 + 904 = 3271, the offset at which __Render__control1 starts writing.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(2367, 904, True))
            ' The seven hidden fields sit inside divPeriod, each followed by a whitespace literal
            ' that only keeps the rendered markup indented.
            parser.AddParsedSubObject(__BuildControlhidTreatmentFDate())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
            parser.AddParsedSubObject(__BuildControlhidTreatmentTDate())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
            parser.AddParsedSubObject(__BuildControlhidOpnKey())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
            parser.AddParsedSubObject(__BuildControlhidmhcode())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
            parser.AddParsedSubObject(__BuildControlhdnPrintRights())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
            parser.AddParsedSubObject(__BuildControlhidStatus())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
            parser.AddParsedSubObject(__BuildControlhidVisitSlno())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            Return control
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControldivViewVisitDates() As HtmlGenericControl
            Dim control As New HtmlGenericControl("div")
            divViewVisitDates = control
            control.ID = "divViewVisitDates"
            CType(control, IAttributeAccessor).SetAttribute("class", "LGShadow LGBorder")
            ' Built holding only a whitespace literal; the style fixes it to the right fifth of
            ' the width with its own vertical scrolling.
            CType(control, IAttributeAccessor).SetAttribute("style", "overflow-y: auto;width:20%;float:right;max-height:90vh;height: 84vh;" & vbCrLf & "                position: static;box-sizing:border-box; ")
            Dim parser As IParserAccessor = control
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
            Return control
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControldivAllergy() As HtmlGenericControl
            Dim control As New HtmlGenericControl("div")
            divAllergy = control
            control.ID = "divAllergy"
            Dim parser As IParserAccessor = control
            ' divAllergy is likewise built empty apart from whitespace.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            Return control
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhdnDocSelEnable() As HtmlInputHidden
            Dim control As New HtmlInputHidden()
            hdnDocSelEnable = control
            CType(control, IAttributeAccessor).SetAttribute("type", "hidden")
            control.ID = "hdnDocSelEnable"
            Return control
        End Function

        <DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As emr_antenatalsummary_aspx)
            ' Runs before any control is created so the page's culture settings apply while the
            ' tree is built.
            InitializeCulture()
            Dim parser As IParserAccessor = __ctrl
            ' Add order fixes the indexes the renderer uses: 0 topbar, 1 divPeriod, 2
            ' divViewVisitDates, 3 divAllergy, 4 hdnDocSelEnable.
            parser.AddParsedSubObject(__BuildControltopbar())
            parser.AddParsedSubObject(__BuildControldivPeriod())
            parser.AddParsedSubObject(__BuildControldivViewVisitDates())
            parser.AddParsedSubObject(__BuildControldivAllergy())
            parser.AddParsedSubObject(__BuildControlhdnDocSelEnable())
            ' With a render delegate set, the page's children are not rendered in the usual loop;
            ' __Render__control1 alone decides where each appears among the static text.
            __ctrl.SetRenderMethodDelegate(New RenderMethod(AddressOf __Render__control1))
        End Sub

        Private Sub __Render__control1(ByVal __w As HtmlTextWriter, ByVal parameterContainer As Control)
            ' Writes resource characters 3271 through 11140 as UTF-8; the later slices start at
            ' 11141, 16104, 18052 and so on, each where the previous one ended.
            Me.WriteUTF8ResourceString(__w, 3271, 7870, True)
            ' Request("DoCode") searches query string, form, cookies and server variables;
            ' JavaScriptStringEncode escapes quotes, backslashes and control characters so the
            ' value fits inside the single quotes around it, and a missing value becomes an empty
            ' string.
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("DoCode")))
            Me.WriteUTF8ResourceString(__w, 11141, 4963, True)
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Type")))
            ' Closes the quoted value opened by the preceding text, then opens the next one.
            __w.Write("';" & vbCrLf & "                    var ShowAntenatalCard = '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("ShowAntenatalCard")))
            ' For pt_no=123 and DoCode=D1 the script's RequestUrl becomes
            ' ../AjaxRequest.aspx?ReqType=EMR_AntenatalSummary&ptno=123&DoCode=D1 followed by
            ' whatever the next resource slice appends.
            __w.Write("';" & vbCrLf & "                    RequestUrl = ""../AjaxRequest.aspx?ReqType=EMR_AntenatalSummary&ptno="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("pt_no")))
            __w.Write("' + ""&DoCode="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("DoCode")))
            Me.WriteUTF8ResourceString(__w, 16104, 1948, True)
            ' Pt_No, PT_NO and pt_no all return the same value because request collection lookups
            ' ignore key case.
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Pt_No")))
            __w.Write("';" & vbCrLf & "                var VisitNo = $(""#hidVisitSlno"").val();" & vbCrLf & "                var docode = '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("DoCode")))
            __w.Write("';" & vbCrLf & "                var fromdate = $(""#txtFrom"").val();" & vbCrLf & "                var todate = $(""#txtTo"").val();" & vbCrLf & "                var ShowAntenatalCard = '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("ShowAntenatalCard")))
            ' When ShowAntenatalCard is Y the script shows the parent frame's divTreatmentprint
            ' and builds a PrintPreview.aspx URL with Page=ANTENATALCARD, the patient number, the
            ' hidOpnKey value and DoCode.
            __w.Write("';" & vbCrLf & "                window.parent.$(""#divTreatmentprint"").show();" & vbCrLf & "                if (ShowAntenatalCard == ""Y"") {" & vbCrLf & "                    var url = ""../EMR/PrintPreview.aspx?Page=ANTENATALCARD&PT_NO="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("PT_NO")))
            __w.Write("' + '&OPN_KEY=' + $(""#hidOpnKey"").val() + ""&DoCode="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("DoCode")))
            Me.WriteUTF8ResourceString(__w, 18052, 260, True)
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("PT_NO")))
            __w.Write("' + '&OPN_KEY=' + $(""#hidOpnKey"").val() + ""&DoCode="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("DoCode")))
            Me.WriteUTF8ResourceString(__w, 18312, 2922, True)
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("pt_no")))
            __w.Write("';" & vbCrLf & "                var fromdate = $(""#txtFrom"").val();" & vbCrLf & "                var todate = $(""#txtTo"").val();" & vbCrLf & "                var docode = '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("DoCode")))
            Me.WriteUTF8ResourceString(__w, 21234, 723, True)
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Type")))
            __w.Write("';" & vbCrLf & "                var ShowAntenatalCard = '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("ShowAntenatalCard")))
            Me.WriteUTF8ResourceString(__w, 21957, 1248, True)
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("pt_no")))
            ' The first line emitted here is a script comment, so divViewVisitDates is not hidden
            ' while divTools is.
            __w.Write("';" & vbCrLf & "                //  $(""#divViewVisitDates"").hide();" & vbCrLf & "                $(""#divTools"").hide();" & vbCrLf & "                var docode = '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("DoCode")))
            Me.WriteUTF8ResourceString(__w, 23205, 393, True)
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Type")))
            __w.Write("';" & vbCrLf & "                var ShowAntenatalCard = '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("ShowAntenatalCard")))
            Me.WriteUTF8ResourceString(__w, 23598, 3473, True)
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Type")))
            __w.Write("';" & vbCrLf & "                var ShowAntenatalCard = '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("ShowAntenatalCard")))
            __w.Write("';" & vbCrLf & "                RequestUrl = ""../AjaxRequest.aspx?ReqType=EMR_AntenatalSummary&PTNO="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("pt_no")))
            __w.Write("' + ""&DoCode="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("DoCode")))
            Me.WriteUTF8ResourceString(__w, 27071, 2508, True)
            ' Controls(0) is topbar, per the add order in __BuildControlTree; inserting or
            ' reordering a top-level control there would shift every index used here.
            parameterContainer.Controls(0).RenderControl(__w)
            __w.Write(vbCrLf & "        ")
            parameterContainer.Controls(1).RenderControl(__w)
            ' Last resource slice, 29579 plus 416, ending at 29995.
            Me.WriteUTF8ResourceString(__w, 29579, 416, True)
            parameterContainer.Controls(2).RenderControl(__w)
            __w.Write(vbCrLf & "        ")
            parameterContainer.Controls(3).RenderControl(__w)
            __w.Write(vbCrLf & "        ")
            parameterContainer.Controls(4).RenderControl(__w)
            ' The closing tags are written directly rather than taken from the resource.
            __w.Write(vbCrLf & "        <!-- End Dashboard -->" & vbCrLf & "    </div>" & vbCrLf & "    </form>" & vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf)
        End Sub

        <DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            ' Must run before __BuildControlTree, since the resource-based literals and the
            ' renderer both read through the pointer set here.
            Me.SetStringResourcePointer(__stringResource, 0)
            __BuildControlTree(Me)
            ' Registers the two file paths for this request so a change to either file invalidates
            ' the page.
            AddWrappedFileDependencies(__fileDependencies)
            ' Asks ASP.NET to validate request collections when they are read, which includes the
            ' Request lookups in __Render__control1.
            Request.ValidateInput()
        End Sub

        <DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            ' Returns a fixed constant, so every instance reports the same value for this page
            ' type.
            Return 762361840
        End Function

        <DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
            ' Adds nothing of its own; the base class runs the whole page life cycle.
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
