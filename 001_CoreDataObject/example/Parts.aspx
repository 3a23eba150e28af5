<%@ Page Language="C#" AutoEventWireup="true" Inherits="CoreDataObject.Example.Parts" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>Parts (WebDataGridAudiBase)</title></head>
<body>
<form id="form1" runat="server">
  <asp:DataGrid ID="dgParts" runat="server" AutoGenerateColumns="false" CellPadding="3" OnItemCommand="dgParts_ItemCommand">
    <Columns>
      <asp:ButtonColumn CommandName="SelectedItem" Text="選擇" ButtonType="PushButton" />
    </Columns>
  </asp:DataGrid>
  <p>
    <asp:Label ID="labelpart_no" runat="server" /> <asp:TextBox ID="TextBoxColpart_no" runat="server" /><br />
    <asp:Label ID="labelpart_name" runat="server" /> <asp:TextBox ID="TextBoxColpart_name" runat="server" /><br />
    <asp:Label ID="labelqty" runat="server" /> <asp:TextBox ID="TextBoxColqty" runat="server" />
  </p>
  <asp:Button ID="btnNew" runat="server" Text="新增" OnClick="btnNew_Click" OnClientClick="return checkData();" />
  <asp:Button ID="btnUpdate" runat="server" Text="存檔" OnClick="btnUpdate_Click" OnClientClick="return checkData();" />
  <asp:Button ID="btnDelete" runat="server" Text="刪除" OnClick="btnDelete_Click" />
</form>
</body>
</html>
