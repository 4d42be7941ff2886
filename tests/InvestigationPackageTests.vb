Imports System.Text.RegularExpressions
Imports Xunit

' The jobs of the investigation package screen, against the site that start.sh starts on the sample data.
' V1 is insured (limit 800.00) with a saved consultation; V2 is under scheme SCH1 only; V3 is closed; V4 and V5 are DOC2's,
' who needs a principal diagnosis, V5 with one; V6 is plain. The tests run one after another and only the save test writes (V6).
Public Class InvestigationPackageTests

    ''' <summary>
    ''' Dates are written dd/MM/yyyy; the yyyy-MM-dd form in the first test is the one the page
    ''' rejects.
    ''' </summary>
    Private Const Visit1 As String = "VisitNo=V1&Pt_no=P1&DoCode=DOC1&VisitDate=15/12/2026"
    Private Const Visit2 As String = "VisitNo=V2&Pt_no=P2&DoCode=DOC1&VisitDate=15/12/2026"
    ''' <summary>
    ''' Matched character for character, spacing included, against the script the page writes to
    ''' disable its inputs.
    ''' </summary>
    Private Const Disabled As String = "$('input, select,  textarea, #btnPrint, #btnSave').attr('disabled','disabled');"
    Private Const DiagnosisWarning As String = "ShowError('Warning','Investigation not allowed without principal diagnosis.');"

    <Fact>
    Public Sub OpenShowsTheSavedInvestigationsWithTheirTotalsAndTheInsuranceLimit()
        ' V1 opens with four saved items, unbilled 650.00 and billed 100.00 against the 800.00
        ' insurance limit, and with its saved High priority and comment.
        Dim page As New Browser(Visit1)
        Assert.Equal({"Serum Cholesterol Saved", "Serum Triglycerides Saved", "TSH Saved", "Free T4 Saved"}, page.Items())
        Assert.Equal("650.00", page.Text("lblUnbilledAmt"))
        Assert.Equal("100.00", page.Text("lblBilledAmt"))
        Assert.Equal("800.00", page.Text("lblMaxCreditLimit"))
        Assert.Contains("<option selected=""selected"" value=""H"">High</option>", page.Html)
        Assert.Contains(">Fasting sample</textarea>", page.Html)
        For Each icon As String In {"Umbrella", "Billed", "Approved", "Rejected"}
            Assert.Contains("src=""../img/" & icon & ".png""", page.Html)
        Next
        Assert.DoesNotContain(Disabled, page.Html)

        ' The cookies kept by Browser carry the sign-in; only the date form differs from Visit1.
        page.Open("InvestigationPackage.aspx?VisitNo=V1&Pt_no=P1&DoCode=DOC1&VisitDate=2026-12-15")
        Assert.Contains("ShowError('Error','Failed to Load Investigation. Invalid Visit Date.');", page.Html)
    End Sub

    <Fact>
    Public Sub OpenDisablesTheInputsOfAClosedVisitAndWithoutAMandatoryPrincipalDiagnosis()
        ' V3 is closed, so its inputs are disabled, but its doctor DOC1 needs no diagnosis, so no
        ' warning appears.
        Dim page As New Browser("VisitNo=V3&Pt_no=P3&DoCode=DOC1&VisitDate=15/12/2026")
        Assert.Contains(Disabled, page.Html)
        Assert.DoesNotContain(DiagnosisWarning, page.Html)

        page.Open("InvestigationPackage.aspx?VisitNo=V4&Pt_no=P4&DoCode=DOC2&VisitDate=15/12/2026")
        ' A DOC2 visit without a principal diagnosis both warns and disables.
        Assert.Contains(DiagnosisWarning, page.Html)
        Assert.Contains(Disabled, page.Html)

        ' With the diagnosis in place, V5 neither warns nor disables.
        page.Open("InvestigationPackage.aspx?VisitNo=V5&Pt_no=P5&DoCode=DOC2&VisitDate=15/12/2026")
        Assert.DoesNotContain(DiagnosisWarning, page.Html)
        Assert.DoesNotContain(Disabled, page.Html)
    End Sub

    <Fact>
    Public Sub SearchListsPackagesAHundredAPageAndTheSchemeFilterKeepsTheSchemeOnes()
        Dim page As New Browser(Visit2 & "&AutoSearch=Y")
        Assert.Contains("var AutoSearch = 'Y';", page.Html)
        ' An empty search lists every package: 100 on page one and 25 on page two, 125 in the
        ' sample data.
        page.Post("txtSearch", "", "btnSearch", "Search")
        Assert.Equal(100, Regex.Matches(page.Html, "data-pdcode=").Count)
        Assert.Contains("MoveCursorToSearchTextEnd();", page.Html)
        page.Post("__EVENTTARGET", "grdItemSelection", "__EVENTARGUMENT", "Page$2")
        Assert.Equal(25, Regex.Matches(page.Html, "data-pdcode=").Count)

        ' PK003 is SCH1's package, so the search grid marks it with the scheme icon, written there
        ' with single quotes and Img, unlike the item grid.
        page.Post("txtSearch", "sugar", "btnSearch", "Search")
        Assert.Equal({"PK003"}, PackagesListed(page))
        Assert.Contains("src='../Img/Scheme.png'", page.Html)
        page.Post("txtSearch", "profile", "btnSearch", "Search")
        Assert.Equal({"PK001", "PK004"}, PackagesListed(page))
        ' Neither profile package is under SCH1, so the scheme-only filter empties the list; the
        ' filter stays on for the next search, which keeps only PK003.
        page.Post("__EVENTTARGET", "chkSchemeOnly", "chkSchemeOnly", "on")
        Assert.Empty(PackagesListed(page))
        page.Post("txtSearch", "", "btnSearch", "Search")
        Assert.Equal({"PK003"}, PackagesListed(page))
    End Sub

    <Fact>
    Public Sub AddPackageListsItsProceduresAsNewRowsOnce()
        Dim page As New Browser(Visit2)
        page.Post("txtSearch", "sugar", "btnSearch", "Search")
        Dim add As String = page.InRow("PK003", "btnAdd")
        page.Click(add)
        ' PK003's two procedures come in as new rows totalling 300.00, flagged with the scheme and
        ' approval icons.
        Assert.Equal({"Fasting Blood Sugar New", "HbA1c New"}, page.Items())
        Assert.Equal("300.00", page.Text("lblUnbilledAmt"))
        Assert.Contains("src=""../img/Scheme.png""", page.Html)
        Assert.Contains("src=""../img/ApprovalReq.png""", page.Html)

        ' Adding the same package again gives the already-added warning.
        page.Click(add)
        Assert.Contains("ShowError('Warning','Package Already Added.');", page.Html)

        ' A fresh Browser starts a new session, so PK003's unsaved rows are gone; PK005 adds no
        ' rows, raises no error and leaves the limit unmarked.
        page = New Browser(Visit2)
        page.Post("txtSearch", "vitamin", "btnSearch", "Search")
        page.Click(page.InRow("PK005", "btnAdd"))
        Assert.Empty(page.Items())
        Assert.DoesNotContain("Failed to Add Procedure.", page.Html)
        Assert.Contains("$('#MaxLimitDiv').removeClass('MaxLimit');", page.Html)
    End Sub

    <Fact>
    Public Sub RemovePackageDropsItsNewRowsAndMarksItsSavedOnesRemovedUnlessBilled()
        Dim page As New Browser(Visit1)
        page.Click(page.InRow("PK004", "btnAdd"))
        Assert.Equal("Serum Creatinine New", page.Items().Last())
        ' A new row that is removed is dropped outright, which brings back exactly the four saved
        ' rows.
        page.Click(page.InRow("Serum Creatinine", "btnRemove"))
        Assert.Equal({"Serum Cholesterol Saved", "Serum Triglycerides Saved", "TSH Saved", "Free T4 Saved"}, page.Items())

        ' Removing a saved row hides it and takes unbilled from 650.00 to 500.00, so that row
        ' counted 150.00; billed stays 100.00.
        page.Click(page.InRow("Serum Triglycerides", "btnRemove"))
        Assert.Equal({"Serum Cholesterol Saved", "TSH Saved", "Free T4 Saved"}, page.Items())
        Assert.Equal("500.00", page.Text("lblUnbilledAmt"))
        Assert.Equal("100.00", page.Text("lblBilledAmt"))
    End Sub

    <Fact>
    Public Sub SaveWritesTheItemsPriorityAndCommentThenReloads()
        ' V6 is the only visit this class writes; the test ends by removing its items again, so a
        ' rerun finds no items.
        Dim page As New Browser("VisitNo=V6&Pt_no=P6&DoCode=DOC1&VisitDate=15/12/2026")
        page.Post("txtSearch", "thyroid", "btnSearch", "Search")
        page.Click(page.InRow("PK002", "btnAdd"))
        ' One post saves priority H, the comment and approved quantity 2 for TSH, all set in the
        ' same form.
        page.Post("__EVENTTARGET", "btSave", "dpSelect", "H", "txtComment", "Urgent", page.InRow("TSH", "txtApprQty"), "2")
        Assert.Contains("ShowSuccess();", page.Html)
        Assert.Equal({"TSH Saved", "Free T4 Saved"}, page.Items())

        ' Reopening reads back from the database: the rows, priority, comment, a numeric request
        ' number, the approved quantity and the approval icon.
        page.Open("InvestigationPackage.aspx?VisitNo=V6&Pt_no=P6&DoCode=DOC1&VisitDate=15/12/2026")
        Assert.Equal({"TSH Saved", "Free T4 Saved"}, page.Items())
        Assert.Contains("<option selected=""selected"" value=""H"">High</option>", page.Html)
        Assert.Contains(">Urgent</textarea>", page.Html)
        Assert.Matches("hdnPrSlno[^>]*value=""\d+""", page.Html)
        Assert.Matches("txtApprQty[^>]*value=""2""", page.Html)
        Assert.Contains("src=""../img/ApprovalReq.png""", page.Html)

        ' Removing a saved row and saving deletes it, so the reopened page lists no items.
        page.Click(page.InRow("Free T4", "btnRemove"))
        page.Post("__EVENTTARGET", "btSave")
        page.Open("InvestigationPackage.aspx?VisitNo=V6&Pt_no=P6&DoCode=DOC1&VisitDate=15/12/2026")
        Assert.Empty(page.Items())
    End Sub

    <Fact>
    Public Sub SaveWarnsWithoutPackagesBillingOutletOrQuantity()
        Dim page As New Browser(Visit2)
        ' Saving with no items warns.
        page.Post("__EVENTTARGET", "btSave")
        Assert.Contains("ShowError('Warning','No Packages Selected.');", page.Html)

        page.Post("txtSearch", "sugar", "btnSearch", "Search")
        page.Click(page.InRow("PK003", "btnAdd"))
        ' A quantity of 0 on one new row blocks the save.
        page.Post("__EVENTTARGET", "btSave", page.InRow("HbA1c", "txtQty"), "0")
        Assert.Contains("ShowError('Warning','Actual Quantity Cannot be Zero.');", page.Html)

        ' Signing in at H2 instead of H1 gives the billing outlet warning for the same package.
        page = New Browser(Visit2, "H2")
        page.Post("txtSearch", "sugar", "btnSearch", "Search")
        page.Click(page.InRow("PK003", "btnAdd"))
        page.Post("__EVENTTARGET", "btSave")
        Assert.Contains("ShowError('Warning','Billing Outlet not found');", page.Html)
    End Sub

    <Fact>
    Public Sub LimitIsMarkedOverTheInsuranceLimitOrAnExpiredCreditLimit()
        Dim page As New Browser(Visit1)
        ' V1 starts unmarked, and adding PK004 sets the mark.
        Assert.Contains("$('#MaxLimitDiv').removeClass('MaxLimit');", page.Html)
        page.Click(page.InRow("PK004", "btnAdd"))
        Assert.Contains("$('#MaxLimitDiv').addClass('MaxLimit');", page.Html)

        ' With CreditCheck=Y, V1 is marked on opening, while V2 stays unmarked.
        page.Open("InvestigationPackage.aspx?" & Visit1 & "&CreditCheck=Y")
        Assert.Contains("$('#MaxLimitDiv').addClass('MaxLimit');", page.Html)
        page.Open("InvestigationPackage.aspx?" & Visit2 & "&CreditCheck=Y")
        Assert.Contains("$('#MaxLimitDiv').removeClass('MaxLimit');", page.Html)
    End Sub

    Private Shared Function PackagesListed(ByVal page As Browser) As String()
        ' Returns the codes in the search grid's data-pdcode attributes, in page order.
        Return Regex.Matches(page.Html, "data-pdcode=""([^""]*)""").Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

End Class
