<%@ Page AutoEventWireup="false" Inherits="Mboard.write" ValidateRequest="false" %>
<html>
<head>
<meta charset="utf-8">
<title>发表留言</title>
<script>
var caret;
function storeCaret(el) { caret = [el.selectionStart, el.selectionEnd]; }
function insertEmot(n) {
  var c = document.getElementById("content"), t = "[emot" + n + "]", p = caret || [c.value.length, c.value.length];
  c.value = c.value.substring(0, p[0]) + t + c.value.substring(p[1]);
  c.focus();
  c.selectionStart = c.selectionEnd = p[0] + t.length;
  storeCaret(c);
}
function changeFace(n) { document.getElementById("userFace").src = "userface/z" + n + ".gif"; }
function stepFace(d) {
  var s = document.getElementById("curFace");
  s.selectedIndex = (s.selectedIndex + d + s.options.length) % s.options.length;
  changeFace(s.selectedIndex + 1);
}
function toggle(id) { var t = document.getElementById(id); t.value = t.value == "1" ? "0" : "1"; }
</script>
</head>
<body>
<form runat="server">
<p>姓名：<asp:TextBox id="txtname" runat="server" />
<asp:RequiredFieldValidator id="vname" runat="server" ControlToValidate="txtname" ErrorMessage="请填写姓名" /></p>
<p>标题：<asp:TextBox id="txttitle" runat="server" />
<asp:RequiredFieldValidator id="vtitle" runat="server" ControlToValidate="txttitle" ErrorMessage="请填写标题" /></p>
<p>头像：<asp:Image id="userFace" runat="server" />
<asp:HyperLink id="prevFace" runat="server" NavigateUrl="javascript:stepFace(-1)" Text="上一个" />
<asp:DropDownList id="curFace" runat="server" />
<asp:HyperLink id="nextFace" runat="server" NavigateUrl="javascript:stepFace(1)" Text="下一个" /></p>
<p>字体：<asp:DropDownList id="dfont" runat="server">
<asp:ListItem>宋体</asp:ListItem><asp:ListItem>黑体</asp:ListItem><asp:ListItem>Arial</asp:ListItem><asp:ListItem>Courier New</asp:ListItem>
</asp:DropDownList>
大小：<asp:DropDownList id="dsize" runat="server">
<asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem Selected="True">3</asp:ListItem><asp:ListItem>4</asp:ListItem><asp:ListItem>5</asp:ListItem><asp:ListItem>6</asp:ListItem><asp:ListItem>7</asp:ListItem>
</asp:DropDownList>
颜色：<select id="dcolor" runat="server">
<option value="black">黑色</option><option value="red">红色</option><option value="green">绿色</option><option value="blue">蓝色</option>
</select></p>
<p><input type="button" value="B" onclick="toggle('txtb')"><asp:TextBox id="txtb" runat="server" Text="0" Columns="1" />
<input type="button" value="I" onclick="toggle('txti')"><asp:TextBox id="txti" runat="server" Text="0" Columns="1" />
<input type="button" value="U" onclick="toggle('txtu')"><asp:TextBox id="txtu" runat="server" Text="0" Columns="1" />
<input type="button" value="居中" onclick="toggle('txtc')"><asp:TextBox id="txtc" runat="server" Text="0" Columns="1" /></p>
<p>表情：<script>for (var i = 1; i <= 10; i++) document.write('<img src="image/img_bq/' + i + '.gif" onclick="insertEmot(' + i + ')"> ');</script></p>
<p><asp:TextBox id="content" runat="server" TextMode="MultiLine" Rows="8" Columns="60" />
<asp:RequiredFieldValidator id="vcontent" runat="server" ControlToValidate="content" ErrorMessage="请填写内容" /></p>
<p><asp:Button id="btnsubmit" runat="server" Text="发表" /></p>
</form>
</body>
</html>
