Imports System.Reflection
Imports TaoBaoTop

'推荐查看窗口在测试进程里打开，和程序一样以已登录的用户运行，经 http_proxy 连到测试的替身服务器。
<Collection("Server")>
Public Class RecommendTests
    ''' <summary>
    ''' Shared collection fixture; only its Site folder is used here, to find the answer file the
    ''' test server writes.
    ''' </summary>
    Private ReadOnly server As TestServer

    Public Sub New(ByVal server As TestServer)
        Me.server = server
    End Sub

    Private Function OpenWindow() As FormRecommend
        ' Fixes the thread culture so the formatted cell text compared below is always produced
        ' under zh-CN, whatever the machine's culture.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("zh-CN")
        ' Set before the form is created; 100001 is the id in the answer file name
        ' Moni100001Recommend.xml checked in StartAfterEnd_IsRefused_WithoutAsking.
        user_user_id = "100001"
        user_nick = "小明的店"
        Dim form As New FormRecommend()
        form.Show()
        Return form
    End Function

    '搜索随附数据里有推荐的 2026 年
    Private Function Search() As FormRecommend
        Dim form = OpenWindow()
        form.DateTimePickerStart.Value = #1/1/2026#
        form.DateTimePickerEnd.Value = #12/31/2026#
        ' The presser starts before the click because a modal box would block the click until
        ' answered.
        Dim press = TestServer.PressWhenShown("OK")
        form.ButtonM_History.PerformClick()
        ' WaitForExit returning true within 1500 ms means the presser found and clicked an OK
        ' window, i.e. a box appeared during the search.
        Assert.False(press.WaitForExit(1500), "搜索时出现了消息框")
        ' Killing the timeout process ends its whole process group, so the xdotool script still
        ' waiting does not linger into later tests.
        Process.Start("kill", CStr(press.Id)).WaitForExit()
        Return form
    End Function

    '像用户那样在控件上引发事件，如 OnLinkClicked、OnCellContentClick
    Private Shared Sub Raise(ByVal control As Control, ByVal onEvent As String, ByVal e As EventArgs)
        ' Finds the protected method by name on the control's runtime type and invokes it with e,
        ' so the form's handlers run without real input; a wrong name makes GetMethod return
        ' Nothing and Invoke fail.
        control.GetType().GetMethod(onEvent, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, {e})
    End Sub

    Private Shared Function Column(ByVal form As FormRecommend, ByVal name As String) As String()
        ' FormattedValue gives the text the grid displays, so assertions compare against what a
        ' user sees.
        Return form.DataGridViewM_History.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(name).FormattedValue)).ToArray()
    End Function

    <Fact>
    Public Sub Opens_WithRangeFromAYearAgoToTomorrow()
        Using form = OpenWindow()
            ' Equality with Today means the default values carry no time part.
            Assert.Equal(Today.AddYears(-1), form.DateTimePickerStart.Value)
            Assert.Equal(Today.AddDays(1), form.DateTimePickerEnd.Value)
        End Using
    End Sub

    <Fact>
    Public Sub Search_ListsThisUsersRecommendedInRange_NewestFirst_WithSendLinks()
        Using form = Search()
            Dim grid = form.DataGridViewM_History
            ' One page is 20 rows; page 1 holds 26 down to 7 and page 2 only 6, 5, 4, so 23 rows
            ' match the 2026 range.
            Assert.Equal(20, grid.Rows.Count)
            Assert.Equal({"编号", "用户ID", "旺旺名", "时间", "到期时间", "终身版", "用户状态", "发送"}, grid.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.Name))
            ' Enumerable.Range(7, 20) is 7 to 26; reversed, it gives the newest-first order 26
            ' down to 7.
            Assert.Equal(Enumerable.Range(7, 20).Reverse().Select(Function(i) CStr(i)), Column(form, "编号"))
            Assert.Equal("11月29日 12：08", Column(form, "时间")(0))
            Assert.Equal({"0", "是", "0", "0", "0"}, Column(form, "终身版").Take(5))
            Assert.Equal("0", Column(form, "用户状态")(13))
            Assert.Equal("正常", Column(form, "用户状态")(12))
            Assert.All(Column(form, "发送"), Sub(v) Assert.Equal("发送信息", v))
            Assert.Equal("1/1", form.LinkLabelM_PCount.Text)
        End Using
    End Sub

    <Fact>
    Public Sub NextAndPreviousPage_ShowTheNext20AndBack()
        Using form = Search()
            ' Raising OnLinkClicked with the label's first link acts as a user click on it.
            Raise(form.LinkLabelM_NPage, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(form.LinkLabelM_NPage.Links(0)))
            Assert.Equal({"6", "5", "4"}, Column(form, "编号"))
            Assert.Equal("2/2", form.LinkLabelM_PCount.Text)
            Raise(form.LinkLabelM_FPage, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(form.LinkLabelM_FPage.Links(0)))
            ' Going back must reload a full page that again starts at 26.
            Assert.Equal("26", Column(form, "编号")(0))
            Assert.Equal(20, form.DataGridViewM_History.Rows.Count)
            Assert.Equal("1/1", form.LinkLabelM_PCount.Text)
        End Using
    End Sub

    <Fact>
    Public Sub Send_OpensWebImForTheNick_OrRefusesAnEmptyNick()
        Using form = Search()
            Dim grid = form.DataGridViewM_History
            Dim send = grid.Columns("发送").Index
            ' Row 0 has a nick, so its send link is expected to become visited.
            Raise(grid, "OnCellContentClick", New DataGridViewCellEventArgs(send, 0))
            Assert.True(CType(grid(send, 0), DataGridViewLinkCell).LinkVisited)

            ' The page-1 data must contain a row with an empty 旺旺名; for that row a box needing OK
            ' is expected and the link must stay unvisited.
            Dim empty = Array.IndexOf(Column(form, "旺旺名"), "")
            Dim press = TestServer.PressWhenShown("OK")
            Raise(grid, "OnCellContentClick", New DataGridViewCellEventArgs(send, empty))
            ' Pressed waits for the presser and is true only if it clicked OK before its 30
            ' seconds ran out.
            Assert.True(TestServer.Pressed(press))
            Assert.False(CType(grid(send, empty), DataGridViewLinkCell).LinkVisited)
        End Using
    End Sub

    <Fact>
    Public Sub RightClick_SelectsTheCell()
        Using form = Search()
            Dim grid = form.DataGridViewM_History
            ' Column 3, row 2, mouse at 5,5 inside the cell, right button, one click.
            Raise(grid, "OnCellMouseDown", New DataGridViewCellMouseEventArgs(3, 2, 5, 5, New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0)))
            Assert.True(grid(3, 2).Selected)
            ' A right click is expected both to select the cell and to make it the current cell.
            Assert.Same(grid(3, 2), grid.CurrentCell)
        End Using
    End Sub

    <Fact>
    Public Sub StartAfterEnd_IsRefused_WithoutAsking()
        ' Deleted first so that its absence afterwards shows no request was accepted, since the
        ' server writes this file only for an accepted request.
        Dim answer = Path.Combine(server.Site, "Xml", "Moni100001Recommend.xml")
        File.Delete(answer)
        Using form = OpenWindow()
            ' Start later than end: an OK box is expected, and the grid must stay empty.
            form.DateTimePickerStart.Value = #12/31/2026#
            form.DateTimePickerEnd.Value = #1/1/2026#
            Dim press = TestServer.PressWhenShown("OK")
            form.ButtonM_History.PerformClick()
            Assert.True(TestServer.Pressed(press))
            Assert.False(File.Exists(answer))
            Assert.Equal(0, form.DataGridViewM_History.Rows.Count)
        End Using
    End Sub
End Class
