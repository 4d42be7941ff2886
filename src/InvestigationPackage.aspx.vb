Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Collections.Generic

Partial Class EMR_InvestigationPackage
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Number of decimal places from the hospital settings. Page_Load reloads it on every request
    ''' before any event handler runs, because a page field does not survive between requests.
    ''' grdItem_RowDataBound and LoadInvestigations use it to format amounts. It is also copied to
    ''' hdnDecimalVal so client script can use the same precision.
    ''' </summary>
    Dim _decimalCount As Integer

    ''' <summary>
    ''' Runs on every request. It checks the session, refreshes the decimal precision, and on first
    ''' load only: queues the read-only script, binds the package list, keeps the doctor's diagnosis
    ''' flag, and loads saved investigations. On postbacks it only flags hdnChanged. Filter icons
    ''' and table sections are then reapplied on every request.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim drDoc As DoctorSettingsDto
        Dim drHos As HospitalSettingsDto
        Dim obj As New SettingsBLL
        Dim gFunction As New GenFunction
        gFunction.CheckSession()

        ' Must come before any binding. Event handlers such as grdItem_RowCommand fire after Load,
        ' and their DataBind calls format totals with _decimalCount.
        drHos = obj.GetHospitalSettings
        _decimalCount = drHos.HospitalDecimal
        Me.hdnDecimalVal.Value = _decimalCount

        If Not IsPostBack Then
            ' DisableControls only queues a client script, so the server still loads data for a
            ' read-only visit.
            DisableControls()
            LoadItems()

            ' The doctor code comes from the request, read through Request(...). That lookup
            ' searches the query string, form, cookies and server variables, and is
            ' case-insensitive, so "Pt_no" and "pt_no" elsewhere address the same value.
            drDoc = obj.GetDoctorSettings(Request("DoCode"))

            ' Doctor settings are read only on first load. The flag is kept in ViewState so
            ' LoadInvestigations can still test it when SaveInvestigation calls it on a postback.
            ViewState("DiagnosisMust") = drDoc.DoctorDiagMandatory
            LoadInvestigations()
        Else
            ' Set to "1" on every postback. SaveInvestigation puts it back to "0" after a
            ' successful save, and also when nothing is selected or no billing outlet exists.
            Me.hdnChanged.Value = "1"
        End If

        ' hdnInSchemeCheck holds the visit's scheme code written by LoadItems. With no scheme,
        ' both filter icons are hidden. Otherwise the icon matching the posted "scheme only"
        ' checkbox is shown, so the icons stay correct on postbacks that do not call LoadItems.
        If String.IsNullOrEmpty(Me.hdnInSchemeCheck.Value) Then
            RunScript("$('#ImgInsuredFilterHide').hide();$('#ImgInsuredFilterShow').hide();", True)
        ElseIf chkSchemeOnly.Checked Then
            RunScript("$('#ImgInsuredFilterShow').show();$('#ImgInsuredFilterHide').hide();", True)
        Else
            RunScript("$('#ImgInsuredFilterHide').show();$('#ImgInsuredFilterShow').hide();", True)
        End If

        ' Reapplied on every request, including postbacks where neither grid is rebound.
        SetPager()
    End Sub

    ''' <summary>
    ''' Reads the visit, decides whether insurance applies, fetches the packages matching the search
    ''' box and scheme, optionally filters out non-scheme packages, and binds grdItemSelection. It
    ''' also stores the insurance number and scheme code in hidden fields that grdItem_RowCommand
    ''' reads later. Returns False after logging and showing an error if any step throws.
    ''' </summary>
    Private Function LoadItems() As Boolean
        Try
            Dim obj As New InvestigationPackageBLL
            Dim oVisit As VisitDto
            Dim objbll As New VisitBLL
            Dim objInsBll As New InsuranceBLL
            Dim objInsDto As InsuranceDto
            Dim schemeDT As DataTable

            Dim bEnableInsurance As Boolean = False
            oVisit = objbll.GetVisit(Request("VisitNo"), Request("Pt_no"), Request("DoCode"), "")
            ' A non-empty insurance number turns insurance on and shows the outpatient limit in
            ' lblMaxCreditLimit. CheckCreditLimit and SaveInvestigation compare scheme totals
            ' against that label. Without insurance the label becomes 0, and both comparisons
            ' require a limit above zero, so no limit warning or forced approval can occur.
            If oVisit.InsuranceNo.Length > 0 Then
                bEnableInsurance = True
                objInsDto = objInsBll.GetInsurancesByInsSlNo(oVisit.InsuranceNo)
                lblMaxCreditLimit.Text = objInsDto.MaxLimit_OP
                ' grdItem_RowCommand derives its insurance flag from this hidden value rather than
                ' reloading the visit.
                Me.hdnInsuranceNo.Value = oVisit.InsuranceNo
            Else
                bEnableInsurance = False
                lblMaxCreditLimit.Text = 0.0
                Me.hdnInsuranceNo.Value = ""
            End If

            Dim chk As Boolean = chkSchemeOnly.Checked

            Dim schemeStr As String = ""
            ' Queues the icon script for this request and records the scheme code in
            ' hdnInSchemeCheck. Page_Load reads that field on later postbacks.
            If Not String.IsNullOrEmpty(oVisit.SchemeCode) Then
                If chk Then
                    RunScript("$('#ImgInsuredFilterShow').show();$('#ImgInsuredFilterHide').hide();", True)
                Else
                    RunScript("$('#ImgInsuredFilterHide').show();$('#ImgInsuredFilterShow').hide();", True)
                End If

                hdnInSchemeCheck.Value = oVisit.SchemeCode
                schemeStr = oVisit.SchemeCode
            Else
                hdnInSchemeCheck.Value = ""
                schemeStr = ""
            End If


            ' The search text, the visit scheme code (or empty) and the insurance flag together
            ' select which packages are listed.
            schemeDT = obj.GetPackages(Me.txtSearch.Value, schemeStr, bEnableInsurance)
            ' With "scheme only" checked, packages whose SCHEME column is "N" are deleted. The
            ' grid binds through the table's default view, which leaves deleted rows out, so only
            ' scheme packages are shown.
            If chk Then
                For Each drv As DataRow In schemeDT.Rows
                    If drv("SCHEME") = "N" Then
                        drv.Delete()
                    End If
                Next
            End If

            If oVisit.SchemeCode.Length > 0 Then
                ' grdItem_RowCommand passes this scheme code to GetPackageProcedures, so added
                ' procedures are priced for the visit's scheme.
                hdnSchemeCode.Value = oVisit.SchemeCode
            Else
                hdnSchemeCode.Value = ""
            End If

            grdItemSelection.DataSource = schemeDT
            grdItemSelection.DataBind()
            Return True

        Catch ex As Exception

            Dim gFunction As New GenFunction
            gFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            RunScript("ShowError('Error','Failed to Load Package List.');", False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A new search rebinds the list and clears the remembered selected row, since row positions
    ''' change.
    ''' </summary>
    Protected Sub btnSearch_ServerClick(sender As Object, e As EventArgs) Handles btnSearch.ServerClick

        LoadItems()
        Me.hdnSelectedRow.Value = ""
        RunScript("MoveCursorToSearchTextEnd();", False)
    End Sub

    ''' <summary>
    ''' Moves the header into a thead section and the pager rows into thead/tfoot, so the rendered
    ''' table has separate head and foot sections. SetPager does the same for requests without a
    ''' rebind.
    ''' </summary>
    Protected Sub grdItemSelection_DataBound(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdItemSelection.DataBound
        grdItemSelection.UseAccessibleHeader = True
        If Not IsNothing(grdItemSelection.HeaderRow) Then
            grdItemSelection.HeaderRow.TableSection = TableRowSection.TableHeader
        End If
        If Not IsNothing(grdItemSelection.TopPagerRow) Then
            grdItemSelection.TopPagerRow.TableSection = TableRowSection.TableHeader
        End If
        If Not IsNothing(grdItemSelection.BottomPagerRow) Then
            grdItemSelection.BottomPagerRow.TableSection = TableRowSection.TableFooter
        End If
    End Sub

    ''' <summary>
    ''' The list's data is not kept between requests, so changing page means setting the index and
    ''' querying again through LoadItems.
    ''' </summary>
    Protected Sub grdItemSelection_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdItemSelection.PageIndexChanging
        grdItemSelection.PageIndex = e.NewPageIndex
        LoadItems()
    End Sub


    ''' <summary>
    ''' Adds a package to grdItem. The grid's current contents live only in its posted controls, so
    ''' the handler rebuilds a full DataTable from every existing row. It refuses a package that is
    ''' already present and not removed, appends the package's procedures with new serial numbers,
    ''' and rebinds. Totals are then recomputed and the credit limit rechecked.
    ''' </summary>
    Protected Sub grdItemSelection_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles grdItemSelection.RowCommand

        Try
            Dim dtDisp As DataTable
            Dim objbll As New InvestigationPackageBLL
            Dim dt As New DataTable
            Dim bEnableInsurance As Boolean = False
            Dim maxItemSlno As Integer = 0
            Select Case e.CommandName
                Case "AddItem"

                    ' Columns have no type, so they are strings. This schema matches the one
                    ' rebuilt in grdItem_RowCommand, with one addition: Remarks, which is never
                    ' filled for copied rows.
                    dt.Columns.Add("pkCode")
                    dt.Columns.Add("pkgDesc")
                    dt.Columns.Add("PdCode")
                    dt.Columns.Add("Description")
                    dt.Columns.Add("CPT")
                    dt.Columns.Add("Rate")
                    dt.Columns.Add("Qty")
                    dt.Columns.Add("Remarks")
                    dt.Columns.Add("Scheme")
                    dt.Columns.Add("ApprovalRequired")
                    dt.Columns.Add("OutletCode")
                    dt.Columns.Add("ApprovalStatus")
                    dt.Columns.Add("Billed")
                    dt.Columns.Add("Status")
                    dt.Columns.Add("ItemSlno")

                    dt.Columns.Add("ApprQty")
                    dt.Columns.Add("PRSlno")
                    Dim dr As DataRow
                    ' The duplicate check runs while the rows are copied. Finding the package in
                    ' any row that is not "Removed" stops the whole command with a warning, and
                    ' grdItem is left exactly as posted.
                    For i As Integer = 0 To grdItem.Rows.Count - 1
                        If CType(grdItem.Rows(i).FindControl("hdnPKCode"), HtmlInputHidden).Value = e.CommandArgument And _
                            CType(grdItem.Rows(i).FindControl("hdnStatus"), HtmlInputHidden).Value <> "Removed" Then
                            RunScript("ShowError('Warning','Package Already Added.');", False)
                            Return
                        End If
                        dr = dt.NewRow()
                        dr("pkCode") = CType(grdItem.Rows(i).FindControl("hdnPKCode"), HtmlInputHidden).Value
                        dr("pkgDesc") = CType(grdItem.Rows(i).FindControl("divPkgItem"), HtmlGenericControl).InnerText
                        dr("PdCode") = CType(grdItem.Rows(i).FindControl("hdnPdCode"), HtmlInputHidden).Value
                        dr("Description") = CType(grdItem.Rows(i).FindControl("divItem"), HtmlGenericControl).InnerText
                        dr("Qty") = CType(grdItem.Rows(i).FindControl("txtQty"), HtmlInputText).Value
                        dr("Scheme") = CType(grdItem.Rows(i).FindControl("txtScheme"), HtmlInputHidden).Value
                        dr("ApprovalRequired") = CType(grdItem.Rows(i).FindControl("txtApprovalRequired"), HtmlInputHidden).Value
                        dr("OutletCode") = CType(grdItem.Rows(i).FindControl("txtOutletCode"), HtmlInputHidden).Value
                        dr("CPT") = CType(grdItem.Rows(i).FindControl("hidCPT"), HtmlInputHidden).Value
                        dr("Rate") = CType(grdItem.Rows(i).FindControl("hdnRate"), HtmlInputHidden).Value
                        dr("ApprovalStatus") = CType(grdItem.Rows(i).FindControl("txtApprovalStatus"), HtmlInputHidden).Value
                        dr("Billed") = CType(grdItem.Rows(i).FindControl("txtBilledStatus"), HtmlInputHidden).Value
                        dr("Status") = CType(grdItem.Rows(i).FindControl("hdnStatus"), HtmlInputHidden).Value
                        ' Val turns an empty or non-numeric serial into 0.
                        dr("ItemSlno") = Val(CType(grdItem.Rows(i).FindControl("txtItemSlno"), HtmlInputHidden).Value)
                        dr("ApprQty") = CType(grdItem.Rows(i).FindControl("txtApprQty"), HtmlInputText).Value
                        dr("PRslno") = CType(grdItem.Rows(i).FindControl("hdnPrSlno"), HtmlInputHidden).Value

                        ' Ends up holding the serial of the last copied row, not the largest
                        ' serial. New rows continue numbering from that row.
                        maxItemSlno = CInt(Val(dr("ItemSlno")))
                        dt.Rows.Add(dr)
                    Next
                    If Me.hdnInsuranceNo.Value <> "" Then
                        bEnableInsurance = True
                    Else
                        bEnableInsurance = False
                    End If
                    ' The command argument is the package code. The grid's rows are replaced only
                    ' after this returns, so a failure here leaves grdItem unchanged.
                    dtDisp = objbll.GetPackageProcedures(CType(e.CommandArgument, String), Me.hdnSchemeCode.Value, bEnableInsurance)
                    If Not dtDisp Is Nothing Then
                        If dtDisp.Rows.Count > 0 Then
                            For Each drv As DataRow In dtDisp.Rows
                                dr = dt.NewRow()
                                dr("pkCode") = e.CommandArgument
                                dr("pkgDesc") = drv("pkgDesc")
                                dr("PdCode") = drv("pdcode")
                                dr("Description") = drv("Description")
                                ' Val accepts a null-free numeric string. The ordered quantity
                                ' also seeds the approved quantity further down.
                                dr("Qty") = Val(drv("qty"))
                                dr("Remarks") = ""
                                dr("CPT") = drv("CPT")
                                dr("Rate") = drv("Rate")
                                dr("Scheme") = drv("Scheme")
                                dr("ApprovalRequired") = drv("ApprovalRequired")
                                dr("OutletCode") = drv("OutletCode")
                                dr("ApprovalStatus") = ""
                                ' New rows are unbilled and have Status "New". SaveInvestigation
                                ' reports every other status as edited, so only these rows are
                                ' saved as fresh items.
                                dr("Billed") = "N"
                                dr("Status") = "New"
                                ' Example: if the last existing row has serial 3 and the package
                                ' has two procedures, they get 4 and 5.
                                dr("ItemSlno") = (maxItemSlno + 1)
                                dr("PRslno") = ""
                                dr("ApprQty") = Val(drv("qty"))
                                maxItemSlno = maxItemSlno + 1
                                dt.Rows.Add(dr)

                            Next

                        End If
                    End If

                    ' Marks every row Unchanged before binding, so none is treated as pending.
                    dt.AcceptChanges()

                    ' grdItem_RowDataBound adds each row's amount onto these fields. They must be
                    ' zeroed before DataBind, or the new sums would be added to the old ones.
                    lblBilledAmt.Text = "0.00"
                    lblUnbilledAmt.Text = "0.00"
                    txtSchemeAmount.Value = "0.00"
                    grdItem.DataSource = dt
                    grdItem.DataBind()

                    ' Focuses the approved quantity of the last row, which belongs to the package
                    ' just added.
                    If grdItem.Rows.Count > 0 Then CType(grdItem.Rows(grdItem.Rows.Count - 1).FindControl("txtApprQty"), HtmlInputText).Focus()
                    CheckCreditLimit()
            End Select

        Catch ex As Exception

            Dim gFunction As New GenFunction
            gFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            RunScript("ShowError('Error','Failed to Add Procedure.');", False)
        End Try

    End Sub

    ''' <summary>
    ''' Validates the visit date and loads the consultation for this visit. When a diagnosis is
    ''' mandatory, it checks for a principal diagnosis. It then binds the saved investigation items
    ''' as "Saved" rows and restores the priority dropdown. Called on first load and again after
    ''' every successful save. Returns False for a bad date or an exception.
    ''' </summary>
    Private Function LoadInvestigations() As Boolean

        Dim obj As New InvestigationPackageBLL
        Dim objOpd As OpConsultDto
        Dim opbll As New OpConsultBLL
        Dim diagbl As New DiagnosisBLL
        Dim gFunction As New GenFunction
        Dim dtconsult As New DataTable
        Dim dt As DataTable
        Dim dateV As Date

        Try

            ' The visit date must parse as day/month/year. Otherwise nothing is loaded, though the
            ' Finally block still runs.
            If Not gFunction.ConvertToDate(Request("VisitDate"), dateV, "dd/MM/yyyy") Then
                RunScript("ShowError('Error','Failed to Load Investigation. Invalid Visit Date.');", False)
                Return False
            End If

            objOpd = opbll.GetOpConsultation(Request("VisitNo"), Request("pt_no"), Request("DoCode"), "N")
            ' An OpnKey above zero means a consultation record exists for this visit. Without one
            ' there are no saved items to show.
            Me.hdnOpnKey.Value = objOpd.OpnKey

            If (objOpd.OpnKey > 0) Then

                ' A principal diagnosis is a row with ICD_LEVEL=1. When none exists, the page
                ' warns and disables inputs on the client, but the saved items are still loaded
                ' and shown.
                If ViewState("DiagnosisMust") = "Y" Then
                    dt = diagbl.LoadDiagnosis(Request("pt_no"), objOpd.OpnKey, "", "")

                    If dt.Select("ICD_LEVEL=1").Length <= 0 Then
                        RunScript("ShowError('Warning','Investigation not allowed without principal diagnosis.');", False)
                        RunScript("$('input, select,  textarea, #btnPrint, #btnSave').attr('disabled','disabled');", True)
                    End If

                End If

                dtconsult = obj.LoadInvestigations(objOpd.OpnKey)

                ' Adding a column with a default value fills existing rows with "Saved".
                ' grdItem_RowCommand relies on this to keep saved rows, marking them "Removed"
                ' rather than dropping them.
                Dim column As New DataColumn

                column.ColumnName = "Status"
                column.DefaultValue = "Saved"
                dtconsult.Columns.Add(column)
                txtComment.Value = objOpd.DoctorsComment

                ' Totals are zeroed before DataBind because grdItem_RowDataBound accumulates into
                ' them.
                lblUnbilledAmt.Text = "0.00"
                lblBilledAmt.Text = "0.00"
                txtSchemeAmount.Value = "0.00"

                grdItem.DataSource = dtconsult
                grdItem.DataBind()

                If dtconsult.Rows.Count > 0 Then
                    btnShowPrint.Disabled = False
                    ' The priority of the first saved row sets the dropdown: "L" selects index 0
                    ' and "H" index 1. Any other value, including null, leaves the current
                    ' selection. SaveInvestigation maps the index back to the same letters.
                    Select Case IIf(IsDBNull(dtconsult.Rows(0)("Priority")), "", dtconsult.Rows(0)("Priority"))
                        Case "L"
                            dpSelect.SelectedIndex = 0
                        Case "H"
                            dpSelect.SelectedIndex = 1
                    End Select
                Else

                    ' With no saved items, the total scheme amount is taken from
                    ' txtSchemeAmtOther, formatted to _decimalCount places.
                    txtTotalSchemeAmount.Value = FormatNumber(CDbl(txtSchemeAmtOther.Value), _decimalCount)

                End If
            Else
                ' With no consultation record there can be no diagnosis. A mandatory diagnosis
                ' therefore blocks the page in the same way as a missing principal diagnosis.
                If ViewState("DiagnosisMust") = "Y" Then
                    RunScript("ShowError('Warning','Investigation not allowed without principal diagnosis.');", False)
                    RunScript("$('input, select,  textarea, #btnPrint, #btnSave').attr('disabled','disabled');", True)
                End If
            End If
            CheckCreditLimit()
            Return True
        Catch ex As Exception
            gFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            RunScript("ShowError('Error','Failed to Load Investigation');", False)
            Return False
        Finally

            ' Runs on every exit from the Try, including the early return for an invalid date.
            dtconsult.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Saves the selected items and the consultation details. It checks that there is something to
    ''' save and that a billing outlet exists, then turns every grdItem row, hidden removed rows
    ''' included, into a DTO. Any row with zero quantity aborts the save before anything is stored.
    ''' After Save, the grid is reloaded from stored data. The outer Finally re-enables the save
    ''' button on every outcome.
    ''' </summary>
    Private Function SaveInvestigation() As Boolean
        Try
            Dim objPD As New InvestigationPackageBLL
            Dim objPkg As New List(Of InvestigationPackageDTO)
            Dim objOpd As New OpConsultDto
            Dim gFunction As New GenFunction
            Dim visitDate As Date
            Dim objset As New SettingsBLL
            Dim objhossetting As HospitalSettingsDto
            Dim strOutletVal As String = ""

            Try
                ' Nothing to save only when the grid has no rows and the comment is blank. A
                ' comment alone can still be saved.
                If (grdItem.Rows.Count = 0 And Me.txtComment.Value.Trim().Length = 0) Then
                    RunScript("ShowError('Warning','No Packages Selected.');", False)
                    hdnChanged.Value = "0"
                    Return False
                End If

                ' The billing outlet is looked up from the session's HoCode and stamped on every
                ' item.
                strOutletVal = objPD.GetPackageOutlet(Session("HoCode"))
                If strOutletVal = "" Then

                    RunScript("ShowError('Warning','Billing Outlet not found');", False)
                    hdnChanged.Value = "0"
                    Return False

                End If

                ' Rows hidden by grdItem_RowDataBound are still in the Rows collection. Their
                ' Visible flag becomes the Removed flag, which is how deletions reach Save.
                For i As Integer = 0 To grdItem.Rows.Count - 1
                    Dim objselectItem As New InvestigationPackageDTO
                    objselectItem.PackageCode = CType(grdItem.Rows(i).FindControl("hdnPKCode"), HtmlInputHidden).Value
                    objselectItem.ProcedureCode = CType(grdItem.Rows(i).FindControl("hdnPdCode"), HtmlInputHidden).Value
                    objselectItem.ProcedureName = CType(grdItem.Rows(i).FindControl("divItem"), HtmlGenericControl).InnerText
                    objselectItem.ActualQuantity = CInt(Val(CType(grdItem.Rows(i).FindControl("txtQty"), HtmlInputText).Value))
                    objselectItem.MHCode = Session("HoCode").ToString().Trim
                    objselectItem.BillOutlet = strOutletVal
                    ' Val gives 0 for blank or non-numeric text, so those are rejected too. The
                    ' check returns at the first such row, so no partial list is saved. Errors
                    ' from focusing the box are ignored.
                    If objselectItem.ActualQuantity = 0 Then
                        RunScript("ShowError('Warning','Actual Quantity Cannot be Zero.');", False)
                        Try
                            CType(grdItem.Rows(i).FindControl("txtQty"), HtmlInputText).Focus()
                        Catch ex As Exception

                        End Try
                        Return False
                    End If
                    objselectItem.ApprovedQuantity = CInt(Val(CType(grdItem.Rows(i).FindControl("txtApprQty"), HtmlInputText).Value))
                    objselectItem.OutletCode = CType(grdItem.Rows(i).FindControl("txtOutletCode"), HtmlInputHidden).Value
                    ' Insurance rows ("I") are forced to need approval when the total scheme
                    ' amount exceeds a positive outpatient limit. Example: limit 500 and total 650
                    ' make every "I" row require approval. With limit 0, or for non-"I" rows, the
                    ' row's own "Y" flag decides.
                    If (CDbl(lblMaxCreditLimit.Text) < CDbl(txtTotalSchemeAmount.Value) And CDbl(lblMaxCreditLimit.Text) > 0 And CType(grdItem.Rows(i).FindControl("txtScheme"), HtmlInputHidden).Value = "I") Then
                        objselectItem.ApprovalRequired = True
                    Else
                        objselectItem.ApprovalRequired = CType(grdItem.Rows(i).FindControl("txtApprovalRequired"), HtmlInputHidden).Value = "Y"
                    End If

                    ' "Saved" and "Removed" rows both count as edited, and only "New" rows do not.
                    objselectItem.ItemEditted = CType(grdItem.Rows(i).FindControl("hdnStatus"), HtmlInputHidden).Value <> "New"
                    objselectItem.Removed = Not grdItem.Rows(i).Visible
                    objselectItem.Rate = Val(CType(grdItem.Rows(i).FindControl("hdnRate"), HtmlInputHidden).Value)
                    objselectItem.UserCode = CType(Session("UserCode"), String)
                    objselectItem.ItemSlno = CInt(Val(CType(grdItem.Rows(i).FindControl("txtItemSlno"), HtmlInputHidden).Value))
                    objselectItem.PRSlno = CType(grdItem.Rows(i).FindControl("hdnPrSlno"), HtmlInputHidden).Value
                    objPkg.Add(objselectItem)
                Next

                ' Checked after the items are built. The thrown exception is caught below and
                ' shows the save error.
                If Not gFunction.ConvertToDate(Request("VisitDate"), visitDate, "dd/MM/yyyy") Then
                    Throw New Exception("Invalid Visit Date")
                End If

                objOpd.DoctorCode = Request("DoCode")
                objOpd.VisitSlNo = Request("VisitNo")

                objOpd.PatientNo = Request("pt_no")
                objOpd.VisitDate = visitDate

                objOpd.UserCode = CType(Session("UserCode"), String)

                ' Index 0 maps to "L" and 1 to "H". Any other index leaves Priority unset.
                If (dpSelect.SelectedIndex = 0) Then
                    objOpd.Priority = "L"
                ElseIf (dpSelect.SelectedIndex = 1) Then
                    objOpd.Priority = "H"
                End If

                objOpd.DoctorsComment = txtComment.Value
                ' Settings are read again here for the investigation-request flag passed to Save.
                objhossetting = objset.GetHospitalSettings()

                objPD.Save(objPkg, objOpd, objhossetting.EnableInvgstRequest, txtComment.Value, Session("HoCode"))

                ' Rebinding from stored data turns the just-saved rows into "Saved" rows with
                ' their current approval and billing state.
                LoadInvestigations()
                hdnChanged.Value = "0"
                RunScript("ShowSuccess();", False)
                Me.hdnSelectedRow.Value = ""
                Return True

            Catch ex As Exception

                gFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
                RunScript("ShowError('Error','Failed to Save Investigation');", False)
                Return False
            End Try
        Finally
            ' Runs after every outcome, including early returns, so the client's save button is
            ' enabled again.
            RunScript("$('#btSave').removeAttr('disabled');", False)
        End Try

    End Function

    ''' <summary>
    ''' Same header and pager sectioning as for the package list, applied to the selected-items
    ''' grid.
    ''' </summary>
    Protected Sub grdItem_DataBound(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdItem.DataBound
        grdItem.UseAccessibleHeader = True
        If Not IsNothing(grdItem.HeaderRow) Then
            grdItem.HeaderRow.TableSection = TableRowSection.TableHeader
        End If
        If Not IsNothing(grdItem.TopPagerRow) Then
            grdItem.TopPagerRow.TableSection = TableRowSection.TableHeader
        End If
        If Not IsNothing(grdItem.BottomPagerRow) Then
            grdItem.BottomPagerRow.TableSection = TableRowSection.TableFooter
        End If
    End Sub

    ''' <summary>
    ''' Removes one package's items. The clicked row is reached through the button's parent (cell)
    ''' and that cell's parent (row). The command argument must contain at least two ';'-separated
    ''' parts; the second is the package code. The grid is rebuilt from its posted rows, then
    ''' rebound.
    ''' </summary>
    Protected Sub grdItem_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles grdItem.RowCommand
        Dim dt As New DataTable
        Dim row As GridViewRow = CType(CType(e.CommandSource, Control).Parent.Parent, GridViewRow)
        Dim hdnItem As HtmlInputHidden
        Dim objinbll As New InvestigationBLL
        Try


            Dim datarw As DataRow
            Select Case e.CommandName
                Case "RemoveItem"
                    lblBilledAmt.Text = "0.00"
                    lblUnbilledAmt.Text = "0.00"
                    txtSchemeAmount.Value = "0.00"
                    dt.Columns.Add("PdCode")
                    dt.Columns.Add("Description")
                    dt.Columns.Add("CPT")
                    dt.Columns.Add("Rate")
                    dt.Columns.Add("Qty")
                    dt.Columns.Add("Scheme")
                    dt.Columns.Add("ApprovalRequired")
                    dt.Columns.Add("OutletCode")
                    dt.Columns.Add("ApprovalStatus")
                    dt.Columns.Add("Billed")
                    dt.Columns.Add("Status")
                    dt.Columns.Add("ItemSlno")
                    dt.Columns.Add("pkCode")
                    dt.Columns.Add("pkgDesc")
                    dt.Columns.Add("PRSlno")
                    dt.Columns.Add("ApprQty")

                    ' Rows of other packages are kept. Rows of the chosen package are kept only if
                    ' "Saved" and are then marked "Removed", so SaveInvestigation can delete them.
                    ' Its unsaved rows are dropped outright. Example: a package with one saved
                    ' unbilled row, one saved billed row and one new row ends with the first
                    ' hidden, the second still "Saved", and the third gone.
                    For i As Integer = 0 To grdItem.Rows.Count - 1
                        Dim strArrayDetails() As String = e.CommandArgument.ToString.Split(";"c)
                        hdnItem = CType(grdItem.Rows(i).FindControl("hdnStatus"), HtmlInputHidden)
                        If (strArrayDetails(1) <> CType(grdItem.Rows(i).FindControl("hdnPKCode"), HtmlInputHidden).Value Or hdnItem.Value = "Saved") Then
                            datarw = dt.NewRow()
                            datarw("PkCode") = CType(grdItem.Rows(i).FindControl("hdnPKCode"), HtmlInputHidden).Value
                            datarw("pkgDesc") = CType(grdItem.Rows(i).FindControl("divPkgItem"), HtmlGenericControl).InnerText
                            datarw("PdCode") = CType(grdItem.Rows(i).FindControl("hdnPdCode"), HtmlInputHidden).Value
                            datarw("Description") = CType(grdItem.Rows(i).FindControl("divItem"), HtmlGenericControl).InnerText
                            datarw("Qty") = CType(grdItem.Rows(i).FindControl("txtQty"), HtmlInputText).Value
                            datarw("Scheme") = CType(grdItem.Rows(i).FindControl("txtScheme"), HtmlInputHidden).Value
                            datarw("ApprovalRequired") = CType(grdItem.Rows(i).FindControl("txtApprovalRequired"), HtmlInputHidden).Value
                            datarw("CPT") = CType(grdItem.Rows(i).FindControl("hidCPT"), HtmlInputHidden).Value
                            datarw("Rate") = CType(grdItem.Rows(i).FindControl("hdnRate"), HtmlInputHidden).Value
                            datarw("OutletCode") = CType(grdItem.Rows(i).FindControl("txtOutletCode"), HtmlInputHidden).Value
                            datarw("ApprovalStatus") = CType(grdItem.Rows(i).FindControl("txtApprovalStatus"), HtmlInputHidden).Value
                            datarw("Status") = CType(grdItem.Rows(i).FindControl("hdnStatus"), HtmlInputHidden).Value
                            If strArrayDetails(1) = datarw("PkCode") Then
                                datarw("Status") = "Removed"
                            End If
                            If row.RowIndex = i And hdnItem.Value = "Saved" Then

                                datarw("Status") = "Removed"

                            End If
                            datarw("ItemSlno") = CType(grdItem.Rows(i).FindControl("txtItemSlno"), HtmlInputHidden).Value
                            datarw("PRSlno") = CType(grdItem.Rows(i).FindControl("hdnPrSlno"), HtmlInputHidden).Value
                            Dim ItemBillStatus As String
                            ' Asks the back end for every kept row. "Y" marks the row billed and
                            ' restores its posted status, so a billed item is never marked
                            ' removed. Any answer other than "N" or "Y" keeps the posted billed
                            ' flag.
                            ItemBillStatus = objinbll.CheckItemBilling(datarw("PdCode"), Me.Request("DoCode").Trim(), Me.Request("pt_no").Trim(), Request("visitno").ToString.Trim(), datarw("PkCode"), "", 0)
                            If ItemBillStatus = "N" Then
                                datarw("Billed") = "N"
                            ElseIf ItemBillStatus = "Y" Then
                                datarw("Billed") = "Y"
                                datarw("Status") = CType(grdItem.Rows(i).FindControl("hdnStatus"), HtmlInputHidden).Value
                            Else
                                datarw("Billed") = CType(grdItem.Rows(i).FindControl("txtBilledStatus"), HtmlInputHidden).Value
                            End If
                            datarw("ApprQty") = CType(grdItem.Rows(i).FindControl("txtApprQty"), HtmlInputText).Value
                            dt.Rows.Add(datarw)
                        End If
                    Next
                    ' Marks every row Unchanged before binding.
                    dt.AcceptChanges()


                    grdItem.DataSource = dt
                    grdItem.DataBind()
            End Select
            ' Runs after any grdItem command, not only RemoveItem, using the totals just
            ' recomputed by the bind.
            CheckCreditLimit()
        Catch ex As Exception
            Dim gFunction As New GenFunction
            gFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            RunScript("ShowError('Error','Failed to Add/Remove Item');", False)
        End Try

    End Sub

    ''' <summary>
    ''' Save's result is only reported through the scripts it queues.
    ''' </summary>
    Protected Sub btSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btSave.Click
        SaveInvestigation()

    End Sub

    ''' <summary>
    ''' Queues script to run in the browser. With addScriptTag True, it is wrapped in a
    ''' document-ready handler. Registration goes through ScriptManager so it also works in partial
    ''' postbacks. Blocks with the same type and key register only once, so the key combines the
    ''' current second with a random number. This lets several scripts queued in one request all
    ''' run.
    ''' </summary>
    Private Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        If addScriptTag Then
            Script = "$(document).ready(function() {   " + Script + "});"
        End If
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType, DateTime.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), Script, True)
    End Sub

    ''' <summary>
    ''' Called once per grdItem row during DataBind. It hides removed rows, picks the
    ''' scheme/insurance and approval icons, and locks rows that are approved, rejected or billed.
    ''' It also adds quantity × rate into the billed, unbilled and insurance totals. The totals are
    ''' accumulated, so every bind site must zero them first.
    ''' </summary>
    Protected Sub grdItem_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grdItem.RowDataBound
        Try
            If e.Row.RowType = DataControlRowType.DataRow Then
                Dim hdnItem As HtmlInputHidden
                hdnItem = CType(e.Row.FindControl("hdnStatus"), HtmlInputHidden)
                ' Removed rows stay in the grid, only hidden, so SaveInvestigation still sends
                ' them with Removed set.
                If hdnItem.Value = "Removed" Then
                    e.Row.Visible = False
                End If

                Dim txtQty As HtmlInputText
                Dim txtbldStatus As HtmlInputHidden
                Dim ImgApproval As HtmlImage
                Dim imgBillStatus As HtmlImage
                Dim imgInsurance As HtmlImage

                imgInsurance = CType(e.Row.FindControl("imgInsurance"), HtmlImage)
                Dim SchmeCheck As String
                SchmeCheck = CType(e.Row.FindControl("txtScheme"), HtmlInputHidden).Value
                ' Scheme flag "I" shows the insurance icon and "Y" the scheme icon. Any other
                ' value hides the icon.
                If (SchmeCheck = "I") Then

                    imgInsurance.Visible = True
                    imgInsurance.Src = "../img/Umbrella.png"
                    imgInsurance.Attributes("title") = "Under Insurance"
                ElseIf (SchmeCheck = "Y") Then
                    imgInsurance.Visible = True
                    imgInsurance.Src = "../img/Scheme.png"
                    imgInsurance.Attributes("title") = "Under Scheme"
                Else
                    imgInsurance.Visible = False
                    imgInsurance.Src = ""
                    imgInsurance.Attributes("title") = ""
                End If

                ImgApproval = CType(e.Row.FindControl("imgApproval"), HtmlImage)
                Dim strapprovalstatus As String = CType(e.Row.FindControl("txtApprovalStatus"), HtmlInputHidden).Value
                ' Approved and Rejected rows can no longer be edited or removed. Empty,
                ' "NotRequired" and "NotApproved" show an icon only when approval is required. Any
                ' other status leaves the icon as rendered.
                If strapprovalstatus = "Approved" Then


                    CType(e.Row.FindControl("txtQty"), HtmlInputText).Disabled = True
                    CType(e.Row.FindControl("btnRemove"), System.Web.UI.WebControls.ImageButton).Visible = False
                    CType(e.Row.FindControl("txtApprQty"), HtmlInputText).Disabled = True

                    ImgApproval.Visible = True
                    ImgApproval.Src = "../img/Approved.png"
                    ImgApproval.Attributes("title") = "Approved"

                ElseIf strapprovalstatus = "NotRequired" Or strapprovalstatus = "NotApproved" Or strapprovalstatus = "" Then

                    If CType(e.Row.FindControl("txtApprovalRequired"), HtmlInputHidden).Value = "Y" Then

                        ImgApproval.Visible = True
                        ImgApproval.Src = "../img/ApprovalReq.png"
                        ImgApproval.Attributes("title") = "Approval Required"

                    Else
                        ImgApproval.Visible = False
                        ImgApproval.Src = ""
                        ImgApproval.Attributes("title") = ""

                    End If
                ElseIf strapprovalstatus = "Rejected" Then

                    CType(e.Row.FindControl("txtQty"), HtmlInputText).Disabled = True
                    CType(e.Row.FindControl("btnRemove"), System.Web.UI.WebControls.ImageButton).Visible = False
                    CType(e.Row.FindControl("txtApprQty"), HtmlInputText).Disabled = True

                    ImgApproval.Visible = True
                    ImgApproval.Src = "../img/Rejected.png"
                    ImgApproval.Attributes("title") = "Rejected"

                End If
                Dim strBillStatus As String = CType(e.Row.FindControl("txtBilledStatus"), HtmlInputHidden).Value

                ' A billed row is locked the same way as an approved one, whatever its approval
                ' status.
                If strBillStatus = "Y" Then

                    CType(e.Row.FindControl("txtQty"), HtmlInputText).Disabled = True
                    CType(e.Row.FindControl("btnRemove"), System.Web.UI.WebControls.ImageButton).Visible = False
                    CType(e.Row.FindControl("txtApprQty"), HtmlInputText).Disabled = True

                    imgBillStatus = CType(e.Row.FindControl("imgBillStatus"), HtmlImage)
                    imgBillStatus.Visible = True
                    imgBillStatus.Src = "../img/Billed.png"
                    imgBillStatus.Attributes("title") = "Billed"

                End If
                txtQty = CType(e.Row.FindControl("txtQty"), HtmlInputText)
                txtbldStatus = CType(e.Row.FindControl("txtBilledStatus"), HtmlInputHidden)
                ' Removed rows are left out of the totals. Example: quantity 2 at rate 150 adds
                ' 300 to the unbilled total if the row is unbilled. If its scheme flag is "I", the
                ' same 300 is also added to txtSchemeAmount, which CheckCreditLimit compares with
                ' the limit.
                If hdnItem.Value <> "Removed" Then
                    If txtbldStatus.Value = "Y" Then
                        lblBilledAmt.Text = FormatNumber(lblBilledAmt.Text + (Val(txtQty.Value)) * CType(e.Row.FindControl("hdnRate"), HtmlInputHidden).Value, _decimalCount)
                    Else
                        lblUnbilledAmt.Text = FormatNumber(lblUnbilledAmt.Text + (Val(txtQty.Value)) * CType(e.Row.FindControl("hdnRate"), HtmlInputHidden).Value, _decimalCount)
                    End If
                    If CType(e.Row.FindControl("txtScheme"), HtmlInputHidden).Value = "I" Then
                        txtSchemeAmount.Value = FormatNumber(txtSchemeAmount.Value + (Val(txtQty.Value)) * CType(e.Row.FindControl("hdnRate"), HtmlInputHidden).Value, _decimalCount)
                    End If
                End If
            End If
        Catch ex As Exception
            Dim gFunction As New GenFunction
            gFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            RunScript("ShowError('Error','Failed to load Items');", False)
        End Try
    End Sub

    ''' <summary>
    ''' Queues a script that disables the page's inputs and buttons when the consultation can no
    ''' longer be edited. Any failure is only logged, leaving the page editable.
    ''' </summary>
    Private Sub DisableControls()
        Try
            Dim opbll As New OpConsultBLL
            If Not opbll.IsEditable(Request("VisitNo"), Request("pt_no"), Request("DoCode")) Then
                RunScript("   $('input, select,  textarea, #btnPrint, #btnSave').attr('disabled','disabled'); ", True)
            End If
        Catch ex As Exception
            Dim gFunction As New GenFunction
            gFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Highlights the limit box in one of two modes. With CreditCheck=Y in the request, the back
    ''' end judges the total scheme amount against the customer's credit for the visit date, and
    ''' status "A" or "B" triggers the highlight. Otherwise the insurance scheme amount is compared
    ''' with the outpatient limit. Example: limit 1000 and amount 1200 highlight the box, while a
    ''' limit of 0 never does. Errors are only logged.
    ''' </summary>
    Private Sub CheckCreditLimit()
        Dim gfun As New GenFunction
        Dim objbll As New InvestigationBLL
        Dim strCreditStatus As String
        Dim customerCode As String
        Dim dateV As Date = New Date
        Try


            If Request("CreditCheck") = "Y" Then
                ' The parse result is not checked. On failure, dateV keeps its default Date value
                ' and that is what is passed on.
                gfun.ConvertToDate(Request("VisitDate"), dateV, "dd/MM/yyyy")
                customerCode = objbll.GetCustomer(Request("VisitNo"), Request("Pt_no"), Request("DoCode"))
                strCreditStatus = objbll.GetPatientCreditLimit(Request("Pt_no"), customerCode, dateV, txtTotalSchemeAmount.Value)
                If strCreditStatus = "A" Or strCreditStatus = "B" Then
                    ' The pulsate effect is a jQuery UI effect queued after the class is added.
                    RunScript("$('#MaxLimitDiv').addClass('MaxLimit');", True)
                    RunScript("$('#MaxLimitDiv').effect('pulsate',3000);", True)
                Else
                    RunScript("$('#MaxLimitDiv').removeClass('MaxLimit');", True)
                End If
            Else
                If (CDbl(lblMaxCreditLimit.Text) < CDbl(txtSchemeAmount.Value) And CDbl(lblMaxCreditLimit.Text) > 0) Then
                    RunScript("$('#MaxLimitDiv').addClass('MaxLimit');", True)
                    RunScript("$('#MaxLimitDiv').effect('pulsate',3000);", True)
                Else
                    RunScript("$('#MaxLimitDiv').removeClass('MaxLimit');", True)
                End If
            End If
        Catch ex As Exception
            gfun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' The filter itself is applied inside LoadItems. Page_Load has already set the icons from the
    ''' posted checkbox.
    ''' </summary>
    Protected Sub chkSchemeOnly_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSchemeOnly.CheckedChanged
        LoadItems()
    End Sub


    ''' <summary>
    ''' Sets the table sections for both grids on every request. This repeats what the DataBound
    ''' handlers do, so the sections are also correct on postbacks where a grid is not rebound.
    ''' </summary>
    Private Sub SetPager()
        grdItemSelection.UseAccessibleHeader = True
        If Not IsNothing(grdItemSelection.HeaderRow) Then
            grdItemSelection.HeaderRow.TableSection = TableRowSection.TableHeader
        End If
        If Not IsNothing(grdItemSelection.TopPagerRow) Then
            grdItemSelection.TopPagerRow.TableSection = TableRowSection.TableHeader
        End If
        If Not IsNothing(grdItemSelection.BottomPagerRow) Then
            grdItemSelection.BottomPagerRow.TableSection = TableRowSection.TableFooter
        End If

        grdItem.UseAccessibleHeader = True
        If Not IsNothing(grdItem.HeaderRow) Then
            grdItem.HeaderRow.TableSection = TableRowSection.TableHeader
        End If
        If Not IsNothing(grdItem.TopPagerRow) Then
            grdItem.TopPagerRow.TableSection = TableRowSection.TableHeader
        End If
        If Not IsNothing(grdItem.BottomPagerRow) Then
            grdItem.BottomPagerRow.TableSection = TableRowSection.TableFooter
        End If

    End Sub


End Class
