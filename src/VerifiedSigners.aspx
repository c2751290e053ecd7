<%@ Page AutoEventWireup="false" Inherits="Apps_Lists_VerifiedSigners" %>
<%@ Register Assembly="Telerik.Web.UI" Namespace="Telerik.Web.UI" TagPrefix="telerik" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Verified signers</title></head>
<body>
<form id="form1" runat="server">
<telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" />
<telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel1" runat="server" />
<h1>Verified signers</h1>
<asp:Label ID="lblMessage" runat="server" Visible="false" />
<asp:Panel ID="pnlForm" runat="server">
<telerik:RadGrid ID="RadGrid1" runat="server" AllowPaging="true" AllowSorting="true" AllowFilteringByColumn="true">
  <MasterTableView DataKeyNames="Id">
    <Columns>
      <telerik:GridBoundColumn DataField="Name" HeaderText="Name" />
      <telerik:GridBoundColumn DataField="CertID" HeaderText="Certificate" />
      <telerik:GridBoundColumn DataField="Licenses" HeaderText="Licenses" />
      <telerik:GridBoundColumn DataField="LicenseExpireDate" HeaderText="Licenses expire" />
      <telerik:GridBoundColumn DataField="Verified" HeaderText="Verified" />
      <telerik:GridBoundColumn DataField="Active" HeaderText="Active" />
    </Columns>
    <FormTemplate>
      Name <asp:TextBox ID="txtName" runat="server" Text='<%# Bind("Name") %>' />
      <asp:RequiredFieldValidator ID="rfvName" runat="server" ControlToValidate="txtName" ErrorMessage="The name is required." />
      Certificate <asp:DropDownList ID="ddlCert" runat="server" DataSourceID="odsCert" DataTextField="Name" DataValueField="Id"
        AppendDataBoundItems="true" SelectedValue='<%# GetSelectedValue(Eval("CertID")) %>'><asp:ListItem Value="" Text="" /></asp:DropDownList>
      Licenses <asp:TextBox ID="txtLicense" runat="server" Text='<%# Bind("Licenses") %>' />
      Licenses expire (yyyy-mm-dd) <telerik:RadDatePicker ID="dtLicenseExpireDate" runat="server" SelectedDate='<%# Bind("LicenseExpireDate") %>' />
      <asp:CheckBox ID="chkActive" runat="server" Text="Active" Checked='<%# Bind("Active") %>' />
      <asp:Button ID="btnInsert" runat="server" CommandName="PerformInsert" Text="Insert" />
      <asp:Button ID="btnUpdate" runat="server" CommandName="Update" Text="Update" />
      <asp:Button ID="btnCancel" runat="server" CommandName="Cancel" Text="Cancel" CausesValidation="false" />
    </FormTemplate>
  </MasterTableView>
</telerik:RadGrid>
</asp:Panel>
<asp:ObjectDataSource ID="odsCert" runat="server" TypeName="Polst.BusinessLogic.CacheProvider" SelectMethod="GetCerts" />
</form>
</body>
</html>
