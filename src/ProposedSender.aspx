<%@ Page AutoEventWireup="false" Inherits="Apps_Lists_ProposedSender" %>
<%@ Register Assembly="Telerik.Web.UI" Namespace="Telerik.Web.UI" TagPrefix="telerik" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Proposed senders</title></head>
<body>
<form id="form1" runat="server">
<telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" />
<telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel1" runat="server" />
<h1>Proposed senders</h1>
<asp:Label ID="lblMessage" runat="server" Visible="false" />
<asp:Panel ID="pnlForm" runat="server">
<telerik:RadGrid ID="RadGrid1" runat="server" AllowPaging="true" AllowSorting="true" AllowFilteringByColumn="true">
  <MasterTableView DataKeyNames="Id">
    <Columns>
      <telerik:GridBoundColumn DataField="Name" HeaderText="Name" />
      <telerik:GridBoundColumn DataField="Address1" HeaderText="Address" />
      <telerik:GridBoundColumn DataField="Address2" HeaderText="Address 2" />
      <telerik:GridBoundColumn DataField="City" HeaderText="City" />
      <telerik:GridBoundColumn DataField="StateID" HeaderText="State" />
      <telerik:GridBoundColumn DataField="Zip" HeaderText="Zip" />
      <telerik:GridBoundColumn DataField="Phone" HeaderText="Phone" />
      <telerik:GridBoundColumn DataField="Ext" HeaderText="Ext" />
      <telerik:GridBoundColumn DataField="Fax" HeaderText="Fax" />
      <telerik:GridBoundColumn DataField="Active" HeaderText="Active" />
    </Columns>
    <FormTemplate>
      Name <asp:TextBox ID="txtName" runat="server" Text='<%# Bind("Name") %>' />
      <asp:RequiredFieldValidator ID="rfvName" runat="server" ControlToValidate="txtName" ErrorMessage="The name is required." />
      Address <asp:TextBox ID="txtAddress1" runat="server" Text='<%# Bind("Address1") %>' />
      Address 2 <asp:TextBox ID="txtAddress2" runat="server" Text='<%# Bind("Address2") %>' />
      Phone <asp:TextBox ID="txtPhone" runat="server" Text='<%# Bind("Phone") %>' />
      Ext <asp:TextBox ID="txtExt" runat="server" Text='<%# Bind("Ext") %>' />
      Fax <asp:TextBox ID="txtFax" runat="server" Text='<%# Bind("Fax") %>' />
      City <asp:TextBox ID="txtCity" runat="server" Text='<%# Bind("City") %>' />
      State <asp:DropDownList ID="ddlState" runat="server" DataSourceID="odsState" DataTextField="Name" DataValueField="Id"
        OnDataBound="DropDownList_DataBound" SelectedValue='<%# GetAssignedState(Eval("StateID")) %>' />
      Zip <asp:TextBox ID="txtZip" runat="server" Text='<%# Bind("Zip") %>' />
      <asp:CheckBox ID="chkActive" runat="server" Text="Active" Checked='<%# Bind("Active") %>' />
      <asp:Button ID="btnInsert" runat="server" CommandName="PerformInsert" Text="Insert" />
      <asp:Button ID="btnUpdate" runat="server" CommandName="Update" Text="Update" />
      <asp:Button ID="btnCancel" runat="server" CommandName="Cancel" Text="Cancel" CausesValidation="false" />
    </FormTemplate>
  </MasterTableView>
</telerik:RadGrid>
</asp:Panel>
<asp:ObjectDataSource ID="odsState" runat="server" TypeName="Polst.BusinessLogic.CacheProvider" SelectMethod="GetStates" />
</form>
</body>
</html>
