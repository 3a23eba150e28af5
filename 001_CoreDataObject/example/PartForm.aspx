<%@ Page Language="C#" AutoEventWireup="true" Inherits="CoreDataObject.Example.PartForm" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>Part (WebAudiBase)</title></head>
<body>
<form id="form1" runat="server">
  <p>料號 <asp:DropDownList ID="ddlPart" runat="server" AutoPostBack="true" /></p>
  <asp:FormView ID="fvPart" runat="server" DataSourceID="odsPart">
    <ItemTemplate>
      料號 <asp:TextBox ID="part_no" runat="server" ReadOnly="true" Text='<%# Eval("part_no") %>' /><br />
      品名 <asp:TextBox ID="part_name" runat="server" Text='<%# Eval("part_name") %>' /><br />
      數量 <asp:TextBox ID="qty" runat="server" Text='<%# Eval("qty") %>' />
    </ItemTemplate>
  </asp:FormView>
  <asp:ObjectDataSource ID="odsPart" runat="server" TypeName="Core.DataObject.DataSourceSupport.WebAudiBase" SelectMethod="Query">
    <SelectParameters>
      <asp:ControlParameter Name="key1" ControlID="ddlPart" PropertyName="SelectedValue" />
    </SelectParameters>
  </asp:ObjectDataSource>
  <asp:Button ID="btnSave" runat="server" Text="存檔" OnClick="btnSave_Click" OnClientClick="return checkData();" />
  <asp:GridView ID="gvParts" runat="server" DataSourceID="odsList" />
  <asp:ObjectDataSource ID="odsList" runat="server" TypeName="Core.DataObject.DataSourceSupport.WebAudiBase" SelectMethod="Query" />
</form>
</body>
</html>
