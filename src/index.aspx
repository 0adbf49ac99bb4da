<%@ Page AutoEventWireup="false" Inherits="Mboard.index" %>
<html>
<head>
<meta charset="utf-8">
<title>留言板</title>
</head>
<body>
<p><a href="write.aspx">发表留言</a></p>
<form runat="server">
<asp:GridView id="words" runat="server" AutoGenerateColumns="false" EnableViewState="false">
<Columns>
<asp:ImageField DataImageUrlField="img" HeaderText="头像" />
<asp:BoundField DataField="name" HeaderText="姓名" />
<asp:BoundField DataField="title" HeaderText="标题" />
<asp:BoundField DataField="message" HeaderText="内容" HtmlEncode="false" />
<asp:BoundField DataField="date" HeaderText="时间" />
</Columns>
</asp:GridView>
</form>
</body>
</html>
