#Region " 类设计"

Imports System.Text
Imports System.IO
Imports System.Drawing
''' <summary>
''' Container only; the captcha work sits in the nested class, which callers reach as
''' Validate.CreatValidateNumber.
''' </summary>
Public Class Validate
    Public Class CreatValidateNumber

        ''' <summary>
        ''' Builds the code one character at a time from the comma-separated alphabet, which splits
        ''' into 35 entries (ten digits and 25 letters); the Byte counter limits length to 0–255,
        ''' and a length of 0 returns an empty string.
        ''' </summary>
        Public Function RandomValidateNumber(ByVal length As Integer)
            Dim i As Byte
            Dim chars, validatenum As String
            chars = "0,1,2,3,4,5,6,7,8,9,a,b,c,d,e,f,g,h,i,j,k,l,m,n,o,p,q,r,s,t,u,w,x,y,z"
            Dim arrStr() As String
            arrStr = Split(chars, ",")
            validatenum = ""
            ' The cryptographic generator supplies the randomness for the code itself, while the
            ' drawing below uses the ordinary Random for noise only.
            Dim rng As New System.Security.Cryptography.RNGCryptoServiceProvider
            Dim buf(3) As Byte
            For i = 1 To length
                rng.GetBytes(buf)
                ' Four random bytes become an Int32, and masking with &H7FFFFFFF clears the sign
                ' bit so the Mod result is a valid index 0–34; for example 100 Mod 35 = 30 picks
                ' "u".
                validatenum = validatenum & arrStr((BitConverter.ToInt32(buf, 0) And &H7FFFFFFF) Mod arrStr.Length)
            Next
            Return validatenum
        End Function

        Sub CreatevalidateGraphic(ByVal page As System.Web.UI.Page, ByVal validatenum As String)
            ' The width grows with the text at 12.5 pixels per character, rounded up (4 characters
            ' give 50×22, 3 give 38×22); the height stays fixed at 22.
            Dim image As New System.Drawing.Bitmap(CInt(Math.Ceiling(validatenum.Length * 12.5)), 22)
            Dim g As Graphics = Graphics.FromImage(image)
            Try
                '生成随机生成器
                Dim random As New Random()
                '清空图片背景色
                g.Clear(Color.White)
                '画图片的干扰线
                For i As Integer = 0 To 24
                    ' Each of the 25 noise lines gets endpoints anywhere inside the bitmap, so
                    ' lines can cross the text drawn next.
                    Dim x1 As Integer = random.Next(image.Width)
                    Dim x2 As Integer = random.Next(image.Width)
                    Dim y1 As Integer = random.Next(image.Height)
                    Dim y2 As Integer = random.Next(image.Height)
                    g.DrawLine(Pens.Silver, x1, y1, x2, y2)
                Next
                Dim font As New System.Drawing.Font("Arial", 12, System.Drawing.FontStyle.Regular)
                ' The gradient runs blue to dark red across the whole image at 1.2 degrees, so
                ' character colours shift from left to right.
                Dim brush As New System.Drawing.Drawing2D.LinearGradientBrush(New Rectangle(0, 0, image.Width, image.Height), Color.Blue, Color.DarkRed, 1.2F, True)
                g.DrawString(validatenum, font, brush, 3, 2)
                font.Dispose()
                brush.Dispose()
                '画图片的前景干扰点
                For i As Integer = 0 To 24
                    Dim x As Integer = random.Next(image.Width)
                    Dim y As Integer = random.Next(image.Height)
                    ' Random.Next() is non-negative, so its top byte, used as alpha, stays between
                    ' 0 and 127 and the dots are partly transparent.
                    image.SetPixel(x, y, Color.FromArgb(random.Next()))
                Next
                '画图片的边框线
                g.DrawRectangle(Pens.Silver, 0, 0, image.Width - 1, image.Height - 1)
                '保存图片数据
                Dim stream As New MemoryStream()
                ' The image is encoded into memory first so it can be written to the response as
                ' one byte array.
                image.Save(stream, System.Drawing.Imaging.ImageFormat.Jpeg)
                '输出图片流
                page.Response.Clear()
                ' Clearing the response and setting the JPEG type make the page reply with image
                ' bytes only, with no page markup.
                page.Response.ContentType = "image/jpeg"
                page.Response.BinaryWrite(stream.ToArray())
            Finally
                ' The Finally block releases the GDI+ objects even when drawing or writing fails.
                g.Dispose()
                image.Dispose()
            End Try
        End Sub
    End Class
End Class

Public Class write
    Inherits System.Web.UI.Page

    Protected WithEvents content As System.Web.UI.WebControls.TextBox
    Protected WithEvents userFace As System.Web.UI.WebControls.Image
    Protected WithEvents prevFace As System.Web.UI.WebControls.HyperLink
    Protected WithEvents curFace As System.Web.UI.WebControls.DropDownList
    Protected WithEvents nextFace As System.Web.UI.WebControls.HyperLink
    Protected WithEvents btnsubmit As System.Web.UI.WebControls.Button
    Protected WithEvents txtname As System.Web.UI.WebControls.TextBox
    Protected WithEvents txttitle As System.Web.UI.WebControls.TextBox
    Protected WithEvents vname As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents vtitle As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents vcontent As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents txtb As System.Web.UI.WebControls.TextBox
    Protected WithEvents txti As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtu As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtc As System.Web.UI.WebControls.TextBox
    Protected WithEvents dfont As System.Web.UI.WebControls.DropDownList
    Protected WithEvents dsize As System.Web.UI.WebControls.DropDownList
    Protected WithEvents dcolor As System.Web.UI.HtmlControls.HtmlSelect

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'Web 窗体设计器所需的占位符声明。
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '页面的初始化代码
        InitializeComponent()
    End Sub

#End Region
    '解决text字段的数据插入问题
    '插入数据
    '=========================================
    '函数名: AddNewWord
    '=========================================
    '函数功能: 插入新的发言
    '参数: sql要执行的sql语句
    '参数: values sql语句的参数值
    '=========================================
    Private Sub AddNewWord(ByVal sql As String, ByVal ParamArray values() As Object)
        Dim oDBC, oCmd
        ' The database path is built from the page's own folder plus db\#message.mdb; index uses
        ' the same string.
        oDBC = New OleDb.OleDbConnection("PROVIDER=Microsoft.Jet.OLEDB.4.0;DATA Source=" & Server.MapPath("") & "\db\#message.mdb") '建立连接
        oCmd = New OleDb.OleDbCommand(sql, oDBC) '建立command
        For Each v As Object In values
            ' OLE DB binds "?" parameters by position, so values must arrive in the same order as
            ' the placeholders in sql.
            oCmd.Parameters.Add(New OleDb.OleDbParameter("?", v))
        Next
        Try
            oDBC.Open() '打开连接
            oCmd.ExecuteNonQuery() '执行command 
            ' Redirect ends the request by throwing, which this Catch does not handle, so it
            ' passes through while Finally still closes the connection; Response.Write("失败！") runs
            ' only for database errors.
            Response.Redirect("index.aspx")
        Catch oe As OleDb.OleDbException
            Response.Write("失败！")
        Finally
            oDBC.Close() '关闭连接
        End Try
    End Sub
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' These handlers are re-added on every request because attributes set this way are not
        ' kept across postbacks.
        Me.content.Attributes.Add("onkeyup", "storeCaret(this)")
        Me.content.Attributes.Add("onclick", "storeCaret(this)")
        Me.content.Attributes.Add("onselect", "storeCaret(this)")
        Me.curFace.Attributes.Add("onchange", "changeFace(this.selectedIndex+1)")
        ' The preview image returns to face 1 on every load; later changes are left to the
        ' client-side changeFace script.
        userFace.ImageUrl = "userface/z1.gif"
        If Not IsPostBack Then
            ' The 66 entries are built only on the first request, and view state restores them on
            ' postbacks; Right(i, 2) yields "1" through "66", so the value matches the face
            ' number.
            For i As Integer = 1 To 66
                Me.curFace.Items.Add("头像" & i)
                Me.curFace.Items(i - 1).Value = Right(i, 2)
            Next
        End If
    End Sub
    '=========================================
    '函数名: HTMLEncode
    '=========================================
    '函数功能: HTML字符转换函数,处理用户输入的HTML字符串
    '参数: fString 处理的字符串
    '返回值: 返回处理过的字符串
    '=========================================
    Function HTMLEncode(ByVal fString)

        ' When the input is Nothing the function returns Nothing without changes.
        If Not IsNothing(fString) Then
            fString = Replace(fString, ">", "&gt;")
            fString = Replace(fString, "<", "&lt;")
            fString = Replace(fString, " ", "&nbsp;")
            fString = Replace(fString, Chr(9), "&nbsp;")
            fString = Replace(fString, Chr(34), "&quot;")
            fString = Replace(fString, Chr(39), "&#39;")
            ' Carriage returns are removed before line feeds are handled, so "a" CR LF CR LF "b"
            ' becomes "a</P><P> b"; double line feeds are replaced before single ones so a blank
            ' line does not become two <BR>.
            fString = Replace(fString, Chr(13), "")
            fString = Replace(fString, Chr(10) & Chr(10), "</P><P> ")
            fString = Replace(fString, Chr(10), "<BR> ")
            HTMLEncode = fString
        End If

    End Function
    ''' <summary>
    ''' Only letters, digits and "#" pass through; everything else becomes a numeric entity, so
    ''' "red;" becomes "red&amp;#59;" and Nothing becomes "".
    ''' </summary>
    Private Function AttributeEncode(ByVal value As String) As String
        If value Is Nothing Then Return ""
        Dim sb As New StringBuilder
        For Each ch As Char In value
            If Char.IsLetterOrDigit(ch) OrElse ch = "#"c Then
                sb.Append(ch)
            Else
                sb.Append("&#" & AscW(ch) & ";")
            End If
        Next
        Return sb.ToString()
    End Function
    Private Function FormatMessage(ByVal content As String) As String
        content = HTMLEncode(content)
        ' This runs after HTMLEncode, so the inserted img tags stay real HTML while user markup is
        ' already escaped; "[emot12]" becomes image/img_bq/12.gif.
        content = RegularExpressions.Regex.Replace(content, "\[emot(\d+)\]", "<img src=image/img_bq/$1.gif>")
        ' Each flag box must hold a number, and the value 1 turns its wrapper on; the order nests
        ' bold inside italic, underline, centring and finally the font tag.
        If CDbl(Me.txtb.Text) = 1 Then content = "<b>" & content & "</b>"
        If CDbl(Me.txti.Text) = 1 Then content = "<i>" & content & "</i>"
        If CInt(txtu.Text) = 1 Then content = "<u>" & content & "</u>"
        If CInt(txtc.Text) = 1 Then content = "<p align='center'>" & content & "</p>"
        content = "<font color='" & AttributeEncode(dcolor.Value) & "' size='" & Me.dsize.SelectedValue & "' face='" & Me.dfont.SelectedValue & "'>" & content & "</font>"
        Return content
    End Function
    Private Sub btnsubmit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnsubmit.Click

        If Page.IsValid Then
            Dim sql As String = "insert into word ([name],[title],[img],[message],[date]) values(?,?,?,?,?)"
            ' The face path uses the selected value, so choosing 头像7 stores userface/z7.gif; the
            ' date is stored as text in the server's culture format.
            AddNewWord(sql, Trim(txtname.Text), Trim(txttitle.Text), "userface/z" & curFace.SelectedValue & ".gif", FormatMessage(content.Text), CStr(Now))
        End If
    End Sub
End Class

Public Class index
    Inherits System.Web.UI.Page

    Protected WithEvents words As System.Web.UI.WebControls.GridView

    '列出留言,最新的在前
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim oDBC, oCmd
        oDBC = New OleDb.OleDbConnection("PROVIDER=Microsoft.Jet.OLEDB.4.0;DATA Source=" & Server.MapPath("") & "\db\#message.mdb") '建立连接
        oCmd = New OleDb.OleDbCommand("select [img],[name],[title],[message],[date] from word order by id desc", oDBC)
        Try
            oDBC.Open() '打开连接
            ' The reader stays tied to the open connection, so DataBind must run before Finally
            ' closes it.
            words.DataSource = oCmd.ExecuteReader()
            words.DataBind()
        Finally
            oDBC.Close() '关闭连接
        End Try
    End Sub
End Class

Public Class validatenum
    Inherits System.Web.UI.Page

    '输出4位验证码图片
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim v As New Validate.CreatValidateNumber
        ' The random code is generated first and passed straight to the drawing, so each request
        ' gets a new four-character code and a 50×22 image.
        v.CreatevalidateGraphic(Me, v.RandomValidateNumber(4))
    End Sub
End Class
#End Region
