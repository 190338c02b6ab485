<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="insurance_reimbursment.aspx.vb" Inherits="Insurance_Reimbursment" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>Insurance Reimbursement</title>
    <script src="/javascript/jquery/jquery.min.js"></script>
    <script>
        function ShowError(title, message) { $('#divMessage').text(title + ': ' + message).show(); }
        function checkselect() { $('#txtBilldatefrom').focus(); }
    </script>
</head>
<body>
<form id="frmPatientSearch" runat="server">
    <asp:ScriptManager ID="ScriptManger1" runat="server" />
    <div id="divMessage" style="display:none"></div>
    <asp:UpdatePanel ID="UpdatePanel1" runat="server"><ContentTemplate>
        <div id="PatientSearch">
            Bill date from <input id="txtBilldatefrom" runat="server" placeholder="dd/mm/yyyy" />
            to <input id="txtBilldateTo" runat="server" placeholder="dd/mm/yyyy" />
            Patient ID <input id="txtPatientID" runat="server" />
            Patient name <input id="txtPatientName" runat="server" />
            Bill no <input id="txtbillno" runat="server" />
            Bill type <asp:DropDownList ID="txtBilltype" runat="server">
                <asp:ListItem Value="">--Select--</asp:ListItem>
                <asp:ListItem Value="RPC">Op direct</asp:ListItem>
                <asp:ListItem Value="BIL">Billing</asp:ListItem>
                <asp:ListItem Value="PBL">Pharamcy</asp:ListItem>
                <asp:ListItem Value="IPC">IP Consolidate</asp:ListItem>
                <asp:ListItem Value="OPC">Op Consolidate</asp:ListItem>
            </asp:DropDownList>
            <asp:Button ID="btnPatientSearch" runat="server" Text="Search" />
            <button id="btnClear" runat="server" type="button">Clear</button>
        </div>
        <input type="hidden" id="hdnfrom" runat="server" />
        <input type="hidden" id="hidUAE" runat="server" />
        <input type="hidden" id="hdnhocode" runat="server" />
        <input type="hidden" id="hdnAccntCode" runat="server" />
        <input type="hidden" id="hidHeight" runat="server" />
        <asp:HiddenField ID="hdn_slno" runat="server" />
        <div id="ColumnDiv"></div>
        <div id="divdemmy"></div>
        <img id="imgViewSearch" alt="" src="data:image/gif;base64,R0lGODlhAQABAIAAAAAAAP///yH5BAEAAAAALAAAAAABAAEAAAIBRAA7" />
        <div id="DivPatInfo"></div>
        <div id="SearchListDiv" runat="server">
            <asp:GridView ID="grdPatients" runat="server" AutoGenerateColumns="false" AllowPaging="true">
                <Columns>
                    <asp:BoundField DataField="sl_no" HeaderText="Sl No" />
                    <asp:BoundField DataField="bill_no" HeaderText="Bill No" />
                    <asp:BoundField DataField="bill_date" HeaderText="Bill Date" />
                    <asp:BoundField DataField="pt_no" HeaderText="Patient ID" />
                    <asp:BoundField DataField="pt_name" HeaderText="Patient Name" />
                    <asp:BoundField DataField="ins_name" HeaderText="Insurer" />
                    <asp:BoundField DataField="bill_type" HeaderText="Bill Type" />
                    <asp:BoundField DataField="bill_amount" HeaderText="Bill Amount" />
                    <asp:BoundField DataField="claim_amount" HeaderText="Claim Amount" />
                    <asp:BoundField DataField="approved_amount" HeaderText="Approved Amount" />
                    <asp:BoundField DataField="policy_no" HeaderText="Policy No" />
                    <asp:BoundField DataField="req_status" HeaderText="Status" />
                    <asp:BoundField DataField="req_date" HeaderText="Request Date" />
                    <asp:BoundField DataField="ins_code" Visible="false" />
                    <asp:BoundField DataField="ho_code" Visible="false" />
                    <asp:BoundField DataField="acnt_code" Visible="false" />
                    <asp:BoundField DataField="sal_code" Visible="false" />
                    <asp:BoundField DataField="sal_name" Visible="false" />
                    <asp:BoundField DataField="visit_no" Visible="false" />
                    <asp:BoundField DataField="dis_mode" Visible="false" />
                    <asp:BoundField DataField="dis_hosp" Visible="false" />
                    <asp:BoundField DataField="claim_no" Visible="false" />
                    <asp:BoundField DataField="uhid" HeaderText="UHID" Visible="false" />
                </Columns>
            </asp:GridView>
        </div>
    </ContentTemplate></asp:UpdatePanel>
    <asp:UpdateProgress ID="UpdateProgess1" runat="server"><ProgressTemplate>Searching...</ProgressTemplate></asp:UpdateProgress>
</form>
</body>
</html>
