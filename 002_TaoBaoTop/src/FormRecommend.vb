Imports System.Net
Imports System.Net.Mail
Imports IrisSkin2
Imports System.IO
Imports System.Data.SqlClient
Imports System.Text
Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports System.Web
Imports System.Web.HttpUtility
Imports System.Xml


''' <summary>
''' Queries a remote server for a date-filtered, paged list of recommendation records and shows them
''' in a grid, with a link on each row that opens an instant-message chat with that row's nick. The
''' history button and the previous/next links change the record offset MoniPage, then call
''' M_PageGo. M_PageGo checks the dates, sends the query through Post_MoniXMl2, and only when that
''' returns "1" reads the result XML, named after the current user id, into the grid. The grid's
''' event handlers then format the time and flag columns, paint row numbers and handle right-click
''' selection.
''' </summary>
Public Class FormRecommend

    ''' <summary>
    ''' Record offset of the current page, moved in steps of 20 and sent to the server as PageNum.
    ''' </summary>
    Dim MoniPage As Integer = 0

    ''' <summary>
    ''' Sets the default range from midnight one year ago to midnight tomorrow, so records from
    ''' today are included.
    ''' </summary>
    Private Sub FormRecommend_Load(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles MyBase.Load
        '产生时间
        DateTimePickerStart.Value = Now.AddYears(-1).ToString("yyyy年MM月dd日 00:00:00")
        DateTimePickerStart.Format = DateTimePickerFormat.Custom
        DateTimePickerStart.CustomFormat = "yyyy年MM月dd日"
        DateTimePickerEnd.Value = Now.AddDays(1).ToString("yyyy年MM月dd日 00:00:00")
        DateTimePickerEnd.Format = DateTimePickerFormat.Custom
        DateTimePickerEnd.CustomFormat = "yyyy年MM月dd日"


    End Sub

    Private Sub ButtonM_History_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonM_History.Click
        MoniPage = 0
        If MoniPage < 0 Then MoniPage = 0
        M_PageGo()
    End Sub

    Private Sub LinkLabelM_FPage_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabelM_FPage.LinkClicked
        ' Steps back one page of 20 and clamps at zero, so at offset 0 the value goes to -20 and
        ' back to 0.
        MoniPage = MoniPage - 20
        If MoniPage < 0 Then MoniPage = 0
        M_PageGo()
    End Sub

    Private Sub LinkLabelM_NPage_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabelM_NPage.LinkClicked
        ' Advances one page of 20 records.
        MoniPage = MoniPage + 20
        If MoniPage < 0 Then MoniPage = 0
        M_PageGo()
    End Sub

    Private Sub DataGridViewM_History_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridViewM_History.CellContentClick
        Try
            Dim dgv As DataGridView = sender
            ' Only the added link column reacts, and column 2 must hold the nick that the chat is
            ' opened for.
            If dgv.Columns(e.ColumnIndex).Name = "发送" Then
                If DataGridViewM_History.Item(2, e.RowIndex).Value.ToString = "" Then
                    MsgBox("对不起，无法发送信息哦！", MsgBoxStyle.Exclamation, Me.Text)
                    Exit Sub
                End If
                ' The inner parameter string is URL-encoded as GB2312 as a whole, so its own & and
                ' = survive nesting inside the outer moreProperties value.
                Dim Encod As Encoding = Encoding.GetEncoding("GB2312")
                Dim Nick As String = DataGridViewM_History.Item(2, e.RowIndex).Value
                Dim TBL As String = "nick=" & Nick & "&uid_t=" & Nick & "&status=1&gid=&suid="
                TBL = "http://www.im.alisoft.com/webim/common/online_dispatch_v6.html?fromsite=cntaobao&fromid=&sendsite=cntaobao&sendid=" & Nick & "&imstatus=1&moreProperties=" & System.Web.HttpUtility.UrlEncode(TBL, Encod)
                ' The browser is never added to the form; Navigate alone requests the chat page.
                Dim CreateIntime As New System.Windows.Forms.WebBrowser()
                CreateIntime.ScriptErrorsSuppressed = True
                CreateIntime.Navigate(TBL)
                Dim linkCell As DataGridViewLinkCell = CType(dgv(e.ColumnIndex, e.RowIndex), DataGridViewLinkCell)
                ' Marks the clicked link as visited, which shows because the column tracks visited
                ' state.
                linkCell.LinkVisited = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub DataGridViewM_History_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles DataGridViewM_History.CellFormatting
        ' Time cells become month, day, hour and minute text; DBNull values are left for the
        ' grid's default display.
        If DataGridViewM_History.Columns(e.ColumnIndex).Name = "Time" Or DataGridViewM_History.Columns(e.ColumnIndex).Name = "时间" Then
            If Not e.Value Is DBNull.Value Then e.Value = CDate(e.Value).ToString("MM月dd日 HH：mm")
        End If

        ' Only "1" is mapped to a label; any other non-null value shows unchanged.
        If DataGridViewM_History.Columns(e.ColumnIndex).Name = "终身版" Then
            If e.Value Is DBNull.Value Then
                e.Value = ""
            ElseIf e.Value = "1" Then
                e.Value = "是"
            End If
        End If


        If DataGridViewM_History.Columns(e.ColumnIndex).Name = "用户状态" Then
            If e.Value Is DBNull.Value Then
                e.Value = ""
            ElseIf e.Value = "1" Then
                e.Value = "正常"
            End If
        End If
    End Sub

    Private Sub DataGridViewM_History_RowPostPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowPostPaintEventArgs) Handles DataGridViewM_History.RowPostPaint
        'RowPostPaint 重绘行标题事件
        Dim dgv As DataGridView = sender

        ' Draws the 1-based row number right-aligned in the row header, inset 2 pixels from each
        ' edge.
        If (dgv.RowHeadersVisible) Then
            Dim rect As Rectangle = New Rectangle(e.RowBounds.Left, _
            e.RowBounds.Top, dgv.RowHeadersWidth, e.RowBounds.Height)
            rect.Inflate(-2, -2)
            TextRenderer.DrawText(e.Graphics, (e.RowIndex + 1).ToString(), _
            e.InheritedRowStyle.Font, rect, e.InheritedRowStyle.ForeColor, _
            TextFormatFlags.Right Or TextFormatFlags.VerticalCenter)
        End If
    End Sub

    Private Sub DataGridViewM_History_CellMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGridViewM_History.CellMouseDown
        ' When several rows are already selected, the click leaves that selection unchanged.
        If DataGridViewM_History.SelectedRows.Count > 1 Then Exit Sub
        Try
            DataGridViewM_History.ClearSelection() '取消选择
            ' Selection is cleared for any button, but only a right click on a real cell selects
            ' that cell and makes it current.
            If e.Button = MouseButtons.Right AndAlso e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 Then  '可以判断点击如果是鼠标右键 
                DataGridViewM_History(e.ColumnIndex, e.RowIndex).Selected = True
                DataGridViewM_History.CurrentCell = DataGridViewM_History(e.ColumnIndex, e.RowIndex)
            End If
        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.Exclamation, Me.Text)
        End Try

    End Sub

    Sub M_PageGo()
        Try
            ' Both pickers are compared with their time parts, which the load handler sets to
            ' midnight.
            If DateTimePickerStart.Value > DateTimePickerEnd.Value Then
                MsgBox("开始时间大于结束时间,无法查询!", MsgBoxStyle.Exclamation, Me.Text)
                Exit Sub
            End If
            Dim PostRet As String = Post_MoniXMl2(0, 0)
            ' A "0" from the login check, or an exception message, becomes the text shown by the
            ' catch below.
            If PostRet <> "1" Then Throw New Exception(PostRet)
            Dim ds As New DataSet()
            ds.ReadXml("http://203.0.113.10:8000/Xml/Moni" & user_user_id & "Recommend.xml")


            Try
                ' Clearing the columns also removes the link column added by the previous load, so
                ' it is not added twice.
                DataGridViewM_History.Columns.Clear() '初始化列
                DataGridViewM_History.Rows.Clear()
            Catch ex As Exception

            End Try
            DataGridViewM_History.DataSource = Nothing
            ' Only the first table of the XML is bound; with no tables the grid stays empty.
            If ds.Tables.Count > 0 Then
                DataGridViewM_History.DataSource = ds.Tables(0)
                DataGridViewM_History.Columns(0).Width = 60
                Dim mydt As DataTable = DataGridViewM_History.DataSource
                Dim myview As DataView = mydt.DefaultView
                ' Sorting goes through the table's DefaultView, so the glyph on the time column
                ' has to be set by hand.
                myview.Sort = "时间 DESC"
                DataGridViewM_History.Columns("时间").HeaderCell.SortGlyphDirection = SortOrder.Descending
                ' The link column is added after binding, so it appears after all the data
                ' columns.
                Dim linkCol As New DataGridViewLinkColumn()
                DataGridViewM_History.Columns.Add(linkCol)
                linkCol.Name = "发送"
                linkCol.UseColumnTextForLinkValue = True '显示文本框的内容
                linkCol.Text = "发送信息" '默认显示的内容
                linkCol.LinkBehavior = LinkBehavior.HoverUnderline '下划线
                linkCol.TrackVisitedState = True '保持访问状态
                ' Both sides come from the same offset, for example 40 / 20 + 1 gives "3/3".
                LinkLabelM_PCount.Text = CInt(MoniPage / 20) + 1 & "/" & CInt(MoniPage / 20) + 1
            End If


        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.Exclamation, Me.Text)
        End Try
    End Sub


    ''' <summary>
    ''' Both parameters are overwritten before use, so the values passed in have no effect on the
    ''' request.
    ''' </summary>
    Public Function Post_MoniXMl2(ByVal Url As String, ByVal PostStr As String) As String
        Try
            Dim gb2312 As Encoding = Encoding.GetEncoding("GB2312")
            Url = "http://203.0.113.10:8000/GetMoni.aspx"
            ' The nick is passed through VBAes_i and then GB2312 URL-encoded, and RecordKey is the
            ' 32-character MD5 hash of the user id joined with the nick.
            PostStr = "Action=Recommend&UID=" & user_user_id & "&UName=" & System.Web.HttpUtility.UrlEncode(VBAes_i(user_nick), gb2312) & "&StaTime=" & DateTimePickerStart.Value.ToString("yyyy-MM-dd HH:mm:ss") & "&EndTime=" & DateTimePickerEnd.Value.ToString("yyyy-MM-dd HH:mm:ss") & "&PageNum=" & CStr(MoniPage) & "&RecordKey=" & GetMd5Hash(user_user_id & user_nick, 32)
            Dim request As HttpWebRequest
            request = HttpWebRequest.Create(Url)
            Dim postData As String = PostStr
            request.KeepAlive = True
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            ' The body is encoded with the system default code page, while the reply below is
            ' decoded as UTF-8.
            Dim byteArray As Byte() = Encoding.Default.GetBytes(postData)
            ' ContentLength must be the byte count, not the character count, or the server would
            ' read a truncated or padded body.
            request.ContentLength = byteArray.Length
            Dim newStream As Stream = request.GetRequestStream()
            newStream.Write(byteArray, 0, byteArray.Length)
            newStream.Close()
            Dim response As HttpWebResponse = request.GetResponse()
            Dim stream As StreamReader
            stream = New StreamReader(response.GetResponseStream(), Encoding.UTF8)
            Dim ret As String = stream.ReadToEnd().ToString()
            stream.Close()
            ' ResponseUri gives the final address after any redirects, so landing on the login
            ' page yields "0" instead of "1".
            If InStr(1, response.ResponseUri.AbsoluteUri.ToString, "http://member1.taobao.com/member/login.jhtml") > 0 Then
                '执行到此处说明帐号登陆被淘宝登陆拦截，里边的cookie信息已失效。
                Post_MoniXMl2 = 0
            Else
                Post_MoniXMl2 = 1
            End If
            response.Close()
        Catch ex As Exception
            ' Any network or encoding failure is returned as its message text, which M_PageGo then
            ' throws and shows.
            Post_MoniXMl2 = ex.Message.ToString
        End Try
    End Function

End Class
