<%@ Page Language="vb" AutoEventWireup="false" Inherits="EMR_InvestigationPackage" CodeBehind="InvestigationPackage.aspx.vb" %>

<html xmlns="http://www.w3.org/1999/xhtml">
<head>
    <title></title>
    <link rel="stylesheet" type="text/css" href="../css/style.css" />
    <link href="../css/jquery.autocomplete.css" rel="stylesheet" type="text/css" />
    <link href="../css/jquery.alerts.css" rel="stylesheet" type="text/css" />
    <link href="../snowbox/vseen.css" type="text/css" rel="stylesheet" />
    <script type="text/javascript" src="../JS/jquery.autocomplete.js"></script>
    <script src="../JS/jquery-1.9.1.js"></script>
    <script src="../JS/jquery-ui-1.11.3.js"></script>
    <script src="../JS/jquery.min.js" type="text/javascript"></script>
    <script type="text/javascript" src="../JS/jquery.alerts.js"></script>
    <script type="text/javascript" src="../snowbox/vseen.js"></script>
    <link href="../css/master-style.css" rel="stylesheet" />
    <script src="../Js/moment.js"></script>
    <script type="text/javascript">

        $('#ContentPlaceHolder1_grdInvestigationPackage thead tr th').css('font-size', '11px');
        $('#ContentPlaceHolder1_grdItemSelection thead tr th').css('font-size', '11px');
        $('#ContentPlaceHolder1_grdItem thead tr th').css('font-size', '11px');
        $('#ContentPlaceHolder1_grdPackage thead tr th').css('font-size', '11px');

        function ShowPrint(path) {

            window.open(path, "OutPatientBill", 'toolbar=no,location=no,status=no,scrollbars=yes,resizable=no,width=700,height=500,toppos=200,leftpos=200').focus();

        }
        function CleanresultIP() {
            document.getElementById("dpSelect").selectedIndex = 0;
            var v = document.getElementById("dpSelect").value
           
            var node = document.getElementById("grdItem");
            var DateTypeCollection = node.getElementsByTagName('tr');
            
            $('#' + 'grdItem' + ' tr').each(function () {
                var SpanDate = $(this).find("span[id*='lblCPT']");
                if (SpanDate.text() == "Remarks") {
                }
            });
        }

        $('#SearchCriteria').click(function () {

            newwindow = window.open('../Lab/SearchResult.aspx', 'name', 'height=500,width=800,scrollbars=yes');
            if (window.focus) {
                newwindow.focus()
            }

        });
        $('#CloseSearch').click(function () {


            $('#divResultSearch').hide();

            window.location.reload();
        });

        $(document).ready(function () {

            $("#txtSearch").val('');

            debugger;
            var AutoSearch = '<%= Request("AutoSearch")%>';

            if (AutoSearch == 'Y') {
                AutoSearchData('M');
            }


        });
        function AutoSearchData(aFlag) {

            var str = $('#txtSearch').val();
            debugger;
            if (aFlag == 'D')
                str = document.getElementById('RefProNo').value;
         
            document.getElementById("btnSearch").click();

        }

        function Search() {

            $('#paging').show();
            $('#divResultSearch').show();


        }

        function MoveCursorToSearchTextEnd() {
            Search();
            var txt = document.getElementById('txtSearch');
            txt.focus();
            txt.setSelectionRange(txt.value.length, txt.value.length);
        }

        function ShowError(title, message) {
            alert(title + ': ' + message);
        }

        function ShowSuccess() {
            alert('Saved Successfully.');
        }

        function numOnly(evt) {
            var keyvalue = evt.which || evt.keyCode;
            return keyvalue >= 48 && keyvalue <= 57;
        }

        $('#txtTopFrom').select2({ placeholder: " Select From", width: "250px", height: "80%" });
        $('#txtcreditsearchTo').blur(function () {

            var txtSearchFromdate;
            var txtSearchTodate;
            debugger
            txtSearchFromdate = document.getElementById('txtcreditsearchFrom').value
            txtSearchTodate = document.getElementById('txtcreditsearchTo').value

            if (txtSearchTodate != "") {

                if (txtSearchFromdate == "") {

                    alert("Please Select From Date")
                    document.getElementById('txtcreditsearchTo').value = ""

                    return false;
                }
            }
            if (txtSearchFromdate != "") {
                if (txtSearchTodate != "") {
                    var fromdate = new Date(txtSearchFromdate);
                    var Todate = new Date(txtSearchTodate);
                    var d1 = fromdate.getTime();
                    var d2 = Todate.getTime();

                    if (d1 > d2) {
                        alert("To Date should be equal or Higher then From Date");

                        document.getElementById('txtcreditsearchTo').value = ""

                        return false;
                    }
                }
            }
        });
        $('#SearchCriteria').click(function () {
            newwindow = window.open('../Lab/SearchResult.aspx?From=IP', 'name', 'height=500,width=800,scrollbars=yes');
            if (window.focus) {
                newwindow.focus()
            }


        });
        function TABPressed(evt) {
            var keyvalue = event.which || event.keyCode;
            if (keyvalue == 116) {
                Search();
            }
        }

        function TakeDate(Toid, RecordedDate) {
            debugger;
            if ($('#Chkapp').is(':checked')) {
                if (RecordedDate != '') {
                    var ReportTimeTaken = moment.parseZone(RecordedDate).format('MM/DD/YYYY HH:mm');
                    document.getElementById(Toid).value = ReportTimeTaken;
                }
            }

        }

        function TakeDate_sample(Toid, SourceId) {
            var chkList = document.getElementById('ChkSample');
            var chk = chkList.getElementsByTagName("input");
          
            if (SourceId.checked == true) {
                var SampleStatus = 'C'
                document.getElementById('ContentPlaceHolder1_hdnPreDueTo').value = '2';
            }
            else {
                var SampleStatus = 'UC'
            }
            $.ajax({
                type: "POST",
                url: "InvestigationPackage.aspx/GetSampleTimeTaken",
                data: '{Toid: ' + JSON.stringify(Toid) + ', SampleStatus: ' + JSON.stringify(SampleStatus) + '}',
                contentType: "application/json; charset=utf-8",
                dataType: "json",
                async: false,
                success: function (response) {

                    var Message = response.d;

                    if (Message != '') {

                        var ReportTimeTaken = moment.parseZone(Message).format('MM/DD/YYYY HH:mm');

                        document.getElementById(Toid).value = ReportTimeTaken;
                    }

                },
                error: function (data) {
                    var myJsonStringData = data.responseText;
                    var Message = JSON.parse(myJsonStringData).Message;
                    alert(Message);
                },
                failure: function (response) {
                    var myJsonStringData = data.responseText;
                    var Message = JSON.parse(myJsonStringData).Message;
                    alert(Message);
                }
            });
        }
    </script>
</head>
<body>

    <form id="Laboratory" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <asp:UpdateProgress ID="updateProgress1" runat="server">
            <ProgressTemplate>
                <div class="divLoadStatus" style="top: 40px">
                    Working...Please Wait...</div>
            </ProgressTemplate>
        </asp:UpdateProgress>
        <div id="CenterData" style="width: 100%; background: #fff; border-top: 1px solid #ddd; overflow: visible;">
            <div id="CenterDataMain" style="width: 100%; background: #fff; float: left; overflow: visible">
                <div id="HeadersetTitle" style="float: left; width: 100%">
                    <label id="lblTitle" runat="server">
                        Investigation Package
                    </label>
                </div>
                <asp:UpdatePanel ID="UpdatePanel1" UpdateMode="Conditional" runat="server">
                    <ContentTemplate>
                        <div id="divProcedure" class="bg fl" style="width: 100%; margin-bottom: 30px; margin-top: 10px; overflow: visible;">
                            <div id="SearchOPMain" style="float: left; width: 100%; vertical-align: middle;">
                                <table width="100%" cellpadding="2" cellspacing="0" border="0">
                                    <tr>
                                        <td>
                                            <input id="txtSearch" type="text" name="txtSearch" runat="server" placeholder="Search with package code / package Name / Alias Name..."
                                                style="width: 100%;" />
                                        </td>
                                        <td width="10%">
                                            <input id="btnSearch" runat="server" type="submit" value="Search" title="Search"
                                                style="margin-top: 0px; height: 20px; line-height: 1px;" class="NewButton" />
                                        </td>
                                        <td width="2%">
                                            <img id="ImgInsuredFilterShow" src="../Img/Scheme.png" title="Show All Packages" style="display: none; cursor: pointer"
                                                onclick="document.getElementById('chkSchemeOnly').click();" />
                                            <img id="ImgInsuredFilterHide" src="../Img/NoImage16.png" title="Scheme Packages Only" style="display: none; cursor: pointer"
                                                onclick="document.getElementById('chkSchemeOnly').click();" />
                                        </td>
                                    </tr>
                                </table>
                            </div>
                            <div id="divResultSearch" style="display: none; width: 100%; height: 180px; overflow: scroll">
                                <input id="hdnChanged" runat="server" type="hidden" />
                                <input id="hdnInSchemeCheck" runat="server" type="hidden" />
                                <input id="hdnSelectedRow" runat="server" type="hidden" />
                                <asp:CheckBox ID="chkSchemeOnly" runat="server" Style="display: none" AutoPostBack="true" />
                                <asp:GridView ID="grdItemSelection" runat="server" AllowPaging="true" PagerSettings-Mode="NumericFirstLast"
                                    PageSize="100" CssClass="TableData FS11 TableDataHover" ShowHeaderWhenEmpty="true"
                                    BorderWidth="0px" Width="100%" AutoGenerateColumns="false" CellSpacing="0" CellPadding="2"
                                    BorderStyle="None">
                                    <HeaderStyle CssClass="TableHead" />
                                    <RowStyle CssClass="TableData FS11" />
                                    <PagerStyle CssClass="pgr" />
                                    <PagerSettings Position="Bottom" />
                                    <Columns>
                                        <asp:TemplateField HeaderStyle-HorizontalAlign="Left" ItemStyle-Width="1%">
                                            <ItemTemplate>
                                                <img src='<%# IIf(Container.DataItem("Scheme") = "I", "../Img/Umbrella.png", IIf(Container.DataItem("Scheme") = "Y", "../Img/Scheme.png", "../Img/NoImage16.png"))%>'
                                                    title="<%#IIf(Container.DataItem("Scheme") = "I", "Under Insurance", IIf(Container.DataItem("Scheme") = "Y", "Under Scheme", ""))%>"
                                                    style="float: left" />
                                            </ItemTemplate>
                                        </asp:TemplateField>
                                        <asp:TemplateField HeaderText="Sl#" HeaderStyle-HorizontalAlign="Left" ItemStyle-Width="2%">
                                            <ItemTemplate>
                                                <%#Container.DataItemIndex + 1%>
                                            </ItemTemplate>
                                        </asp:TemplateField>
                                        <asp:TemplateField HeaderText="Description" HeaderStyle-HorizontalAlign="Left" ItemStyle-Width="45%">
                                            <ItemTemplate>
                                                <input runat="server" type="hidden" value='<%#Container.DataItem("PK_CODE")%>' />
                                                <div id="divItem" runat="server" style="text-overflow: ellipsis; overflow: hidden; float: left; width: 90%;">
                                                    <%#Container.DataItem("PKC_DESC")%></div>
                                            </ItemTemplate>
                                        </asp:TemplateField>
                                        <asp:TemplateField ItemStyle-Width="10%" HeaderStyle-HorizontalAlign="Left">
                                            <ItemTemplate>
                                                <asp:ImageButton ID="btnAdd" runat="server" CssClass="NewButton" Style="float: right; cursor: pointer; border: 0px; padding: 0px; margin-right: 30px"
                                                    data-pdcode='<%#Container.DataItem("PK_CODE")%>'
                                                    CommandArgument='<%#Container.DataItem("PK_CODE")%>'
                                                    ToolTip="Add Item to List"
                                                    CommandName="AddItem" ImageUrl="../Img/AddToList.png" />
                                            </ItemTemplate>
                                        </asp:TemplateField>
                                        <asp:TemplateField HeaderText="Total Amount" HeaderStyle-HorizontalAlign="Right"
                                            ItemStyle-Width="30%">
                                            <ItemTemplate>
                                                <div id="divAmount" runat="server" style="text-overflow: ellipsis; overflow: hidden; float: right; text-align: right">
                                                    <%# FormatNumber(Container.DataItem("totalamount"), hdnDecimalVal.Value, , , TriState.False)%></div>
                                            </ItemTemplate>
                                        </asp:TemplateField>
                                        <asp:BoundField DataField="PK_DESC" HeaderText="Description" HeaderStyle-HorizontalAlign="Left"
                                            ItemStyle-Width="75%" Visible="false" />
                                    </Columns>
                                </asp:GridView>
                            </div>
                        </div>
                        <input id="Hidden1" runat="server" type="hidden" />
                        <input id="hdnInsuranceNo" runat="server" type="hidden" />
                        <input id="hdnSchemeCode" runat="server" type="hidden" />
                        <input id="hdnRoomCode" runat="server" type="hidden" />
                        <input id="hdnCVSlno" runat="server" type="hidden" />
                        <input id="hdnTRSlno" runat="server" type="hidden" />
                        <input id="hdnBedCode" runat="server" type="hidden" />
                        <input id="hidResultEntry" runat="server" type="hidden" value="0" />
                        <input id="hidDurationcheck" runat="server" type="hidden" value="0" />
                        <input id="btnhidItemCommand" runat="server" style="display: none;"
                            type="button" />
                        <input id="hiddelecteditem" runat="server" type="hidden" value="" />
                        <input id="hidIndex" runat="server" type="hidden" value="0" />
                    </ContentTemplate>
                    <Triggers>
                        <asp:AsyncPostBackTrigger ControlID="btnSearch" EventName="ServerClick" />
                        <asp:AsyncPostBackTrigger ControlID="btSave" EventName="Click" />
                    </Triggers>
                </asp:UpdatePanel>
                
                <input id="hidPdCode" runat="server" type="hidden" value="" />
                <input id="hidProdesc" runat="server" type="hidden" value="" />
                <input id="hidValidationMessage" runat="server" type="hidden" value="" />
                <input id="hdnDecimalVal" runat="server" type="hidden" />
                <asp:UpdatePanel ID="UpdatePanel2" UpdateMode="Conditional" runat="server">
                    <ContentTemplate>
                        <div style="width: 100%; background: #eee; float: left; height: 410px; overflow: visible">
                            <div style="width: 98%; margin: 0px 0px 0px 0px; background: #fff; float: left">
                                <div style="float: left; width: 100%; margin: 0px; padding: 0px; overflow: visible">
                                    <asp:UpdatePanel ID="upditem" runat="server">
                                        <ContentTemplate>
                                            <asp:GridView ID="grdItem" runat="server" CssClass="TableData FS11 TableDataHover"
                                                Width="100%" BorderWidth="0px" AutoGenerateColumns="False" CellSpacing="0" CellPadding="2"
                                                BorderStyle="None" ShowHeaderWhenEmpty="true">
                                                <HeaderStyle CssClass="TableHead" />
                                                <RowStyle CssClass="TableData FS11" />
                                                <Columns>
                                                    <asp:TemplateField HeaderText="" ItemStyle-Width="150px" HeaderStyle-HorizontalAlign="Left">
                                                        <ItemTemplate>
                                                            <img id="imgInsurance" runat="server" style="float: left" />
                                                            
                                                            <input id="txtScheme" runat="server" type="hidden" value='<%# Container.DataItem("Scheme")%>' />
                                                            <input id="txtApprovalRequired" runat="server" type="hidden" value='<%# Container.DataItem("ApprovalRequired")%>' />
                                                            <input id="txtOutletCode" runat="server" type="hidden" value='<%# Container.DataItem("OutletCode")%>' />
                                                            <input id="txtApprovalStatus" runat="server" type="hidden" value='<%# Container.DataItem("ApprovalStatus")%>' />
                                                            <input id="txtBilledStatus" runat="server" type="hidden" value='<%# Container.DataItem("Billed")%>' />
                                                            <input id="hdnStatus" runat="server" type="hidden" value='<%# Container.DataItem("Status")%>' />
                                                            <input id="txtItemSlno" runat="server" type="hidden" value='<%# Container.DataItem("ItemSlno")%>' />
                                                            <input id="hdnPrSlno" runat="server" type="hidden" value='<%# Container.DataItem("PRSlno")%>' />
                                                        </ItemTemplate>
                                                    </asp:TemplateField>
                                                    <asp:TemplateField HeaderText="" HeaderStyle-HorizontalAlign="Left" ItemStyle-Width="150px">
                                                        <ItemTemplate>
                                                            <img id="imgApproval" runat="server" style="float: left" />
                                                        </ItemTemplate>
                                                    </asp:TemplateField>
                                                    <asp:TemplateField HeaderText="Sl#" HeaderStyle-HorizontalAlign="Left" ItemStyle-Width="2%">
                                                        <ItemTemplate>
                                                            <%#Container.DataItemIndex + 1%>
                                                        </ItemTemplate>
                                                    </asp:TemplateField>
                                                    <asp:TemplateField HeaderText="Description" HeaderStyle-HorizontalAlign="Left" ItemStyle-Width="40%">
                                                        <ItemTemplate>
                                                            <div id="divItem" runat="server" style="text-overflow: ellipsis; overflow: hidden; float: left"><%#Container.DataItem("Description")%></div>
                                                            <input id="hdnPdCode" runat="server" type="hidden" value='<%# Container.DataItem("PdCode")%>' />
                                                        </ItemTemplate>
                                                    </asp:TemplateField>
                                                    <asp:TemplateField HeaderText="Package" HeaderStyle-HorizontalAlign="Left" ItemStyle-Width="20%">
                                                        <ItemTemplate>
                                                            <div id="divPkgItem" runat="server" style="text-overflow: ellipsis; overflow: hidden; float: left"><%#Container.DataItem("pkgDesc")%></div>
                                                            <input id="hdnPKCode" runat="server" type="hidden" value='<%#Container.DataItem("PKCode")%>' />
                                                        </ItemTemplate>
                                                    </asp:TemplateField>
                                                    <asp:BoundField DataField="Description" HeaderText="Description" HeaderStyle-HorizontalAlign="Left"
                                                        ItemStyle-Width="50%" Visible="false" />
                                                    <asp:TemplateField HeaderText="CPT Code" HeaderStyle-HorizontalAlign="Left" ItemStyle-Width="10%">
                                                        <ItemTemplate>
                                                            <asp:Label ID="lblCPT" runat="server" Text='<%#Container.DataItem("CPT")%>'></asp:Label>
                                                            <input id="hidCPT" runat="server" type="hidden" value='<%#Container.DataItem("CPT")%>' />
                                                        </ItemTemplate>
                                                    </asp:TemplateField>
                                                    <asp:BoundField DataField="OutletCode" HeaderText="Outlet" HeaderStyle-HorizontalAlign="Left"
                                                        ItemStyle-Width="13%" Visible="false" />
                                                    <asp:TemplateField HeaderText="Act.Qty" HeaderStyle-HorizontalAlign="Left" ItemStyle-Width="10%">
                                                        <ItemTemplate>
                                                            <input id="txtQty" runat="server" type="text" value='<%#Container.DataItem("Qty")%>'
                                                                autocomplete="off" maxlength="2" style="width: 30px;
                                                    text-align: center" readonly onkeypress="return numOnly(event);" />
                                                        </ItemTemplate>
                                                    </asp:TemplateField>
                                                    <asp:TemplateField HeaderText="Appr.Qty" HeaderStyle-HorizontalAlign="Left" ItemStyle-Width="10%">
                                                        <ItemTemplate>
                                                            <asp:Button ID="btnhidQtyChange" runat="server" Style="display: none;" CommandName="QtyChange" />
                                                            <input id="txtApprQty" runat="server" type="text" value='<%#Container.DataItem("ApprQty")%>'
                                                                autocomplete="off" style="width: 30px;
                                                    text-align: center" onkeypress="return numOnly(event);" />
                                                        </ItemTemplate>
                                                    </asp:TemplateField>
                                                    <asp:TemplateField HeaderText="Rate" HeaderStyle-HorizontalAlign="Right" ItemStyle-HorizontalAlign="Right" ItemStyle-Width="5%">
                                                        <ItemTemplate>
                                                            <input id="hdnRate" runat="server" type="hidden" value='<%# FormatNumber(Container.DataItem("Rate"), hdnDecimalVal.Value, , , TriState.False)%>' />
                                                            <%# FormatNumber(Container.DataItem("Rate"), hdnDecimalVal.Value, , , TriState.False)%>
                                                        </ItemTemplate>
                                                    </asp:TemplateField>
                                                    <asp:TemplateField>
                                                        <ItemTemplate>
                                                            <asp:ImageButton ID="btnRemove" runat="server" CssClass="NewButton" Style="float: right; cursor: pointer;
                                                    border: 0px; padding: 0px;"
                                                                CommandArgument='<%# Container.DataItem("PdCode") + ";" + Container.DataItem("PKCode")%>'
                                                                ToolTip="Remove from List"
                                                                CommandName="RemoveItem" ImageUrl="../Img/boxClose.png" />
                                                            <img id="imgBillStatus" runat="server" visible="false" />
                                                        </ItemTemplate>
                                                    </asp:TemplateField>
                                                </Columns>
                                            </asp:GridView>
                                        </ContentTemplate>
                                    </asp:UpdatePanel>
                                    <input id="hidProStatus" runat="server" type="hidden" />
                                </div>
                            </div>
                        </div>
                        <div style="float: left; width: 100%; background: #DAE5EE">
                            <div style="float: left; width: 100%; margin: 5px; background: #fff; height: 25px;">
                                <table width="100%" cellpadding="0" cellspacing="0" border="0">
                                    <tr>
                                        <td>
                                            <select id="dpSelect" runat="server" name="select">
                                                <option value="L">Low</option>
                                                <option value="H">High</option>
                                            </select>
                                        </td>
                                        <td style="display: none;" align="right">
                                            <button id="btnShowPrint" runat="server" type="button" class="NewButton" style="font-weight: 100;
                                    margin-top: 2px; line-height: 11px; margin-right: 3px; display: none" disabled="disabled">
                                                <img src="../Img/print.png" />Print Investigation</button>
                                        </td>
                                        <td>
                                            <textarea id="txtComment" runat="server" name="textfield" style="width: 99%;
                                    max-height: 38px; height: 28px; resize: none;" maxlength="500"></textarea>
                                            <input id="hdnOpnKey" runat="server" type="hidden" />
                                        </td>
                                        <td align="right">
                                            <div style="float: left; padding: 1px; font-weight: bold; width: 25%">
                                                Unbilled:<asp:Label ID="lblUnbilledAmt" runat="server">0.00</asp:Label>
                                            </div>
                                            <div style="float: left; padding: 1px; font-weight: bold; width: 20%">
                                                Billed:<asp:Label ID="lblBilledAmt" runat="server">0.00</asp:Label>
                                                <input id="txtUnbAmtOther" runat="server" type="hidden" value="0.00" />
                                                <input id="txtBilledAmtOther" runat="server" type="hidden" value="0.00" />
                                                <input id="txtSchemeAmtOther" runat="server" type="hidden" value="0.00" />
                                                <input id="txtSchemeAmount" runat="server" type="hidden" value="0.00" />
                                                <input id="txtTotalSchemeAmount" runat="server" type="hidden" value="0.00" />
                                            </div>
                                        </td>
                                    </tr>
                                </table>
                            </div>
                        </div>
                    </ContentTemplate>
                    <Triggers>
                        <asp:AsyncPostBackTrigger ControlID="grdItemSelection" EventName="RowCommand" />
                        <asp:AsyncPostBackTrigger ControlID="btSave" EventName="Click" />
                    </Triggers>
                </asp:UpdatePanel>
            </div>
        </div>
        <div style="float: left">
            <div id="MaxLimitDiv" style="float: right; padding: 10px; text-align: right; color: #0066CC; font-size: 13px">
                Total Amount:
                <asp:Label ID="lblMaxCreditLimit" runat="server" Style="font-weight: bold">0.00</asp:Label>
            </div>
        </div>
        <div id="divActionButton" style="float: left; width: 100%">
            <div style="float: right; padding: 20px 0; vertical-align: middle;">
                <asp:Button ID="btSave" runat="server" CssClass="NewButton" Text="Save [Alt+S]" UseSubmitBehavior="false"
                    Style="margin-right: 40px" />
            </div>
        </div>
    </form>
</body>
</html>
