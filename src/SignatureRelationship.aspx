<%@ Page AutoEventWireup="false" Inherits="Apps_Lists_SignatureRelationship" %>
<%@ Register Assembly="Telerik.Web.UI" Namespace="Telerik.Web.UI" TagPrefix="telerik" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Signature relationships</title></head>
<body>
<form id="form1" runat="server">
<telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" />
<h1>Signature relationships</h1>
<asp:Label ID="lblMessage" runat="server" Visible="false" />
<asp:Panel ID="pnlForm" runat="server">
<telerik:RadGrid ID="RadGrid1" runat="server" DataSourceID="ods1" AllowPaging="true">
  <MasterTableView DataKeyNames="Id">
    <Columns>
      <telerik:GridBoundColumn DataField="Name" HeaderText="Name" />
      <telerik:GridBoundColumn DataField="Active" HeaderText="Active" />
    </Columns>
    <FormTemplate>
      Name <asp:TextBox ID="txtName" runat="server" Text='<%# Bind("Name") %>' />
      <asp:CheckBox ID="chkActive" runat="server" Text="Active" Checked='<%# Bind("Active") %>' />
      <asp:Button ID="btnInsert" runat="server" CommandName="PerformInsert" Text="Insert" />
      <asp:Button ID="btnUpdate" runat="server" CommandName="Update" Text="Update" />
      <asp:Button ID="btnCancel" runat="server" CommandName="Cancel" Text="Cancel" CausesValidation="false" />
    </FormTemplate>
  </MasterTableView>
</telerik:RadGrid>
</asp:Panel>
<asp:ObjectDataSource ID="ods1" runat="server" TypeName="Polst.BusinessLogic.SignatureRelationshipProvider" DataObjectTypeName="Polst.Model.SignatureRelationship"
  SelectMethod="GetAll" InsertMethod="Upsert" UpdateMethod="Upsert" />
</form>
</body>
</html>
