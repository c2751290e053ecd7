<%@ Page AutoEventWireup="false" Inherits="Apps_Lists_MedicUnit" %>
<%@ Register Assembly="Telerik.Web.UI" Namespace="Telerik.Web.UI" TagPrefix="telerik" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Medical units</title></head>
<body>
<form id="form1" runat="server">
<telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" />
<h1>Medical units</h1>
<asp:Label ID="lblMessage" runat="server" Visible="false" />
<asp:Panel ID="pnlForm" runat="server">
<telerik:RadGrid ID="RadGrid1" runat="server" AllowPaging="true" AllowSorting="true" AllowFilteringByColumn="true">
  <MasterTableView DataKeyNames="Id">
    <Columns>
      <telerik:GridBoundColumn DataField="Name" HeaderText="Name" />
      <telerik:GridBoundColumn DataField="Address" HeaderText="Address" />
      <telerik:GridBoundColumn DataField="City" HeaderText="City" />
      <telerik:GridBoundColumn DataField="StateId" HeaderText="State" />
      <telerik:GridBoundColumn DataField="CountyId" HeaderText="County" />
      <telerik:GridBoundColumn DataField="Zip" HeaderText="Zip" />
      <telerik:GridBoundColumn DataField="Phone" HeaderText="Phone" />
      <telerik:GridBoundColumn DataField="Active" HeaderText="Active" />
    </Columns>
    <FormTemplate>
      Name <asp:TextBox ID="txtName" runat="server" Text='<%# Bind("Name") %>' />
      Address <asp:TextBox ID="txtAddress" runat="server" Text='<%# Bind("Address") %>' />
      City <asp:TextBox ID="txtCity" runat="server" Text='<%# Bind("City") %>' />
      State <asp:DropDownList ID="ddlState" runat="server" DataSourceID="odsState" DataTextField="Name" DataValueField="Id"
        OnDataBound="DropDownList_DataBound" SelectedValue='<%# GetDDLStateSelectedItem(Eval("StateId")) %>' />
      County <asp:DropDownList ID="ddlCounty" runat="server" DataSourceID="odsCounty" DataTextField="Name" DataValueField="Id"
        OnDataBound="DropDownList_DataBound" SelectedValue='<%# GetDDLCountySelectedItem(Eval("CountyId")) %>' />
      Zip <asp:TextBox ID="txtZip" runat="server" Text='<%# Bind("Zip") %>' />
      Phone <telerik:RadMaskedTextBox ID="txtPhoneNumber" runat="server" Text='<%# Bind("Phone") %>' />
      <asp:CheckBox ID="chkActive" runat="server" Text="Active" Checked='<%# Bind("Active") %>' />
      <asp:Button ID="btnInsert" runat="server" CommandName="PerformInsert" Text="Insert" />
      <asp:Button ID="btnUpdate" runat="server" CommandName="Update" Text="Update" />
      <asp:Button ID="btnCancel" runat="server" CommandName="Cancel" Text="Cancel" CausesValidation="false" />
    </FormTemplate>
  </MasterTableView>
</telerik:RadGrid>
</asp:Panel>
<asp:ObjectDataSource ID="odsState" runat="server" TypeName="Polst.BusinessLogic.CacheProvider" SelectMethod="GetStates" />
<asp:ObjectDataSource ID="odsCounty" runat="server" TypeName="Polst.BusinessLogic.CacheProvider" SelectMethod="GetCounties" />
</form>
</body>
</html>
