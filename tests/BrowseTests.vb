Imports System.Reflection

''' <summary>Browsing, cancelling and printing vouchers on the screen.</summary>
Public Class BrowseTests

    ''' <summary>
    ''' Voucher numbers here are the four-digit year-and-month prefix plus a four-digit counter.
    ''' </summary>
    Private Shared ReadOnly Month As String = Format(Today, "yyMM")

    ''' <summary>
    ''' Joins each grid row's acctcode in grid order with single spaces. For example, the second
    ''' voucher gives "5001 1002".
    ''' </summary>
    Private Shared Function Codes(ByVal f As NorriNo) As String
        Return String.Join(" ", From r In f.DataGridView1.Rows.Cast(Of DataGridViewRow)() Select r.Cells("acctcode").Value)
    End Function

    ''' <summary>
    ''' Three balanced branch-1 vouchers, dated 30 days ago, yesterday and today. Their numbers rise
    ''' with their dates, so date order and number order agree.
    ''' </summary>
    Private Shared Sub ThreeVouchers()
        AddVoucher(Month & "0001", Today.AddDays(-30), {"1001", 10D, 0D}, {"4001", 0D, 10D})
        AddVoucher(Month & "0002", Today.AddDays(-1), {"5001", 20D, 0D}, {"1002", 0D, 20D})
        AddVoucher(Month & "0003", Today, {"1002", 30D, 0D}, {"4001", 0D, 30D})
    End Sub

    <Fact>
    Public Sub FindListsTheBranchVouchersAndLoadsThePick()
        OnScreenWith(Sub()
                         ThreeVouchers()
                         ' Adds a branch-2 JV and a branch-1 CR dated today. Neither may appear in
                         ' the find window, which shows only the current branch's JV vouchers.
                         Sql("insert into glmast(brancode,vochtype,vochno,vochdate) values(2,'JV','X1',curdate()),(1,'CR','X2',curdate())")
                     End Sub, FormTag(),
                     Sub(f)
                         Dim listed As New List(Of String)
                         WhenOpen(Of FindGL)(Sub(w)
                                                 listed.AddRange(From r In w.DataGridView1.Rows.Cast(Of DataGridViewRow)() Select CStr(r.Cells("vochno").Value))
                                                 ' Picks the second listed row, which is 0002 given
                                                 ' the newest-first order asserted below.
                                                 w.DataGridView1.CurrentCell = w.DataGridView1.Rows(1).Cells(0)
                                                 w.cmdOK.PerformClick()
                                             End Sub)
                         Press(f.cmdFind)
                         ' The list runs newest first, 0003, 0002, 0001, and X1 and X2 are absent.
                         Assert.Equal({Month & "0003", Month & "0002", Month & "0001"}, listed)
                         Assert.Equal(Month & "0002", f.vochno.Text)
                         Assert.Equal(Today.AddDays(-1), f.vochdate.Value.Date)
                         Assert.Equal("5001 1002", Codes(f))
                         Assert.Equal("20.00", f.Tdramount.Text)
                         Assert.Equal("ADMIN CLERK", f.entruser.Text & " " & f.updtuser.Text)
                         ' Cancel, then Escape, each close the window and leave 0002 loaded.
                         WhenOpen(Of FindGL)(Sub(w) w.cmdCan.PerformClick())
                         Press(f.cmdFind)
                         Assert.Equal(Month & "0002", f.vochno.Text)
                         Assert.Equal("5001 1002", Codes(f))
                         WhenOpen(Of FindGL)(Sub(w) KeyIn(w.DataGridView1, Keys.Escape))
                         Press(f.cmdFind)
                         Assert.Equal(Month & "0002", f.vochno.Text)
                         ' A double-click on the third row (index 2) picks 0001, just as OK would.
                         WhenOpen(Of FindGL)(Sub(w)
                                                 w.DataGridView1.CurrentCell = w.DataGridView1.Rows(2).Cells(0)
                                                 Raise(w.DataGridView1, "OnCellDoubleClick", New DataGridViewCellEventArgs(0, 2))
                                             End Sub)
                         Press(f.cmdFind)
                         Assert.Equal(Month & "0001", f.vochno.Text)
                         ' Enter picks the current row. With no row chosen that is the first one,
                         ' 0003.
                         WhenOpen(Of FindGL)(Sub(w) KeyIn(w.DataGridView1, Keys.Enter))
                         Press(f.cmdFind)
                         Assert.Equal(Month & "0003", f.vochno.Text)
                     End Sub)
    End Sub

    <Fact>
    Public Sub PreviousAndNextStepThroughTheVouchersWithinTheDayLimit()
        OnScreenWith(AddressOf ThreeVouchers, FormTag(linkdoc:=Month & "0002"),
                     Sub(f)
                         ' Starting from 0002, Next goes to 0003. A second Next at the last
                         ' voucher stays on 0003.
                         Press(f.cmdNext)
                         Assert.Equal(Month & "0003", f.vochno.Text)
                         Assert.Equal("1002 4001", Codes(f))
                         Press(f.cmdNext)
                         Assert.Equal(Month & "0003", f.vochno.Text)
                         ' Two presses of Prev step 0003 to 0002 to 0001.
                         Press(f.cmdPrev)
                         Press(f.cmdPrev)
                         Assert.Equal(Month & "0001", f.vochno.Text)
                     End Sub)
        OnScreenWith(Sub()
                         ThreeVouchers()
                         ' With a 10-day limit, 0002 (dated yesterday) can still be shown. 0001 is
                         ' 30 days old, so Prev from 0002 stays where it is.
                         Sql("update adusers set reportLimitDays=10")
                     End Sub, FormTag(linkdoc:=Month & "0002"),
                     Sub(f)
                         Press(f.cmdPrev)
                         Assert.Equal(Month & "0002", f.vochno.Text)
                     End Sub)
    End Sub

    <Fact>
    Public Sub SwitchBranchListsTheBranchesAndReloadsUnderThePick()
        OnScreenWith(Sub()
                         AddVoucher(Month & "0001", Today, {"1001", 10D, 0D}, {"4001", 0D, 10D})
                         ' Branch 4's name is a prefix of branch 3's, which the next test's search
                         ' uses.
                         Sql("insert into adbranches values(3,'Harbour Branch',0),(4,'Harbour',0)")
                         ' Branch 2 gets a voucher with the same number but a single line on 2222.
                         ' Switching to branch 2 must reload that number there.
                         Sql("insert into glmast(brancode,vochtype,vochno,vochdate) values(2,'JV',@p0,curdate())", Month & "0001")
                         Sql("insert into gltran(brancode,vochtype,vochno,tranno,acctcode,dramount,cramount) values(2,'JV',@p0,1,'2222',5,0)", Month & "0001")
                     End Sub, FormTag(linkdoc:=Month & "0001"),
                     Sub(f)
                         Dim listed As New List(Of String)
                         WhenOpen(Of FindWind)(Sub(w)
                                                   ' The window opens with auto-refresh ticked under
                                                   ' the default setup, so its rows are already filled.
                                                   Assert.True(w.AutoRefresh.Checked)
                                                   ' Column 1 holds the branch name, and the grid's
                                                   ' blank new-row line is skipped.
                                                   listed.AddRange(From r In w.DataGridView1.Rows.Cast(Of DataGridViewRow)() Where Not r.IsNewRow Select CStr(r.Cells(1).Value))
                                                   w.DataGridView1.CurrentCell = w.DataGridView1.Rows(1).Cells(0)
                                                   w.cmdOK.PerformClick()
                                               End Sub)
                         Press(f.cmdSwBranch)
                         ' An admin user sees all four branches, listed in code order 1 to 4.
                         Assert.Equal({"Head Office", "City Branch", "Harbour Branch", "Harbour"}, listed)
                         ' The button shows the code, " - " and the branch name.
                         Assert.Equal("2 - City Branch", f.cmdSwBranch.Text)
                         Assert.Equal("2", f.brancode.Text)
                         ' Only 2222 shows, so the lines were loaded from branch 2 rather than
                         ' carried over from branch 1.
                         Assert.Equal("2222", Codes(f))
                         WhenOpen(Of FindWind)(Sub(w)
                                                   w.DataGridView1.CurrentCell = w.DataGridView1.Rows(3).Cells(0)
                                                   ' Double-clicking the fourth row picks branch 4,
                                                   ' Harbour.
                                                   Raise(w.DataGridView1, "OnCellDoubleClick", New DataGridViewCellEventArgs(0, 3))
                                               End Sub)
                         Press(f.cmdSwBranch)
                         Assert.Equal("4 - Harbour", f.cmdSwBranch.Text)
                         Press(f.cmdNew)
                         ' Switching branch is disabled while a new voucher is being entered.
                         Assert.False(f.cmdSwBranch.Enabled)
                     End Sub)
    End Sub

    <Fact>
    Public Sub BranchListFollowsTheUserAndTheSearchString()
        OnScreenWith(Sub()
                         Sql("insert into adbranches values(3,'Harbour Branch',0)")
                         Sql("insert into adusers(userid,username,usertype) values('CLERK','Clerk','O')")
                         ' CLERK, with user type 'O', is mapped to branches 1 and 3 only, so City
                         ' Branch (2) must never be listed.
                         Sql("insert into aduserbrans values('CLERK',1),('CLERK',3)")
                         ' With auto-refresh off in setup, the window opens unticked and empty
                         ' until FindNow is pressed.
                         Sql("update adsetup set helpwindow_autorefr=0")
                     End Sub, FormTag(userid:="CLERK"),
                     Sub(f)
                         Dim listed As New List(Of String)
                         WhenOpen(Of FindWind)(Sub(w)
                                                   Assert.False(w.AutoRefresh.Checked)
                                                   Assert.Equal(0, w.DataGridView1.Rows.Cast(Of DataGridViewRow)().Count(Function(r) Not r.IsNewRow))
                                                   w.FindNow.PerformClick()
                                                   listed.AddRange(From r In w.DataGridView1.Rows.Cast(Of DataGridViewRow)() Where Not r.IsNewRow Select CStr(r.Cells(1).Value))
                                                   w.TextBox1.Text = "Harb"
                                                   w.FindNow.PerformClick()
                                                   listed.AddRange(From r In w.DataGridView1.Rows.Cast(Of DataGridViewRow)() Where Not r.IsNewRow Select CStr(r.Cells(1).Value))
                                                   ' OK takes the current row, which after the "Harb"
                                                   ' filter is Harbour Branch.
                                                   w.cmdOK.PerformClick()
                                               End Sub)
                         Press(f.cmdSwBranch)
                         ' The first search lists CLERK's two branches. The "Harb" search adds
                         ' Harbour Branch once more; Harbour (4) is excluded because CLERK is not
                         ' mapped to it.
                         Assert.Equal({"Head Office", "Harbour Branch", "Harbour Branch"}, listed)
                         Assert.Equal("3 - Harbour Branch", f.cmdSwBranch.Text)
                     End Sub)
    End Sub

    <Fact>
    Public Sub DeleteAsksThenCancelsTheVoucherAndLines()
        Dim no As String = Month & "0002"
        OnScreenWith(Sub()
                         ' 0001 is dated the last day of the previous year. Deleting it gives
                         ' "Invalid Date", the first message in the list.
                         AddVoucher(Month & "0001", New Date(Today.Year - 1, 12, 31), {"1001", 10D, 0D})
                         AddVoucher(no, Today, {"1001", 10D, 0D}, {"4001", 0D, 10D})
                     End Sub, FormTag(linkdoc:=Month & "0001"),
                     Sub(f)
                         ' Answer returns the list that collects message texts. Passing said again
                         ' later adds to that same list, in order.
                         Dim said As List(Of String) = Answer("OK")
                         Press(f.cmdDel)
                         Press(f.cmdNext)
                         ' While this posting row, dated today, exists, deleting today's 0002 is
                         ' refused as a posted period. The row is removed right after.
                         Sql("insert into adposting values(2,@p0)", Format(Today, "yyyyMMdd"))
                         Answer("OK", said)
                         Press(f.cmdDel)
                         Sql("delete from adposting")
                         ' Answering No leaves nothing cancelled.
                         Answer("No", said)
                         Press(f.cmdDel)
                         Assert.Equal(0, Rows("select * from glmast where iscancel=1").Rows.Count)
                         ' Yes confirms the delete and OK acknowledges the success message, so two
                         ' answers are queued for one press.
                         Answer("Yes", said)
                         Answer("OK", said)
                         Press(f.cmdDel)
                         Assert.Equal({"Invalid Date", "Cannot delete transactions in Posted Period", "Are You Sure, Delete this document ?",
                                       "Are You Sure, Delete this document ?", "Document Cancelled Seccessfully!"}, said)
                         ' Delete marks the voucher as cancelled rather than removing it.
                         Dim head As DataRow = Rows("select * from glmast where vochno='" & no & "'").Rows(0)
                         Assert.Equal("1 ADMIN", head!iscancel & " " & head!cancuser)
                         ' cancdttm must begin with today's date in yyyy-MM-dd form.
                         Assert.StartsWith(Format(Today, "yyyy-MM-dd"), head!cancdttm)
                         ' Both of 0002's lines are also flagged as cancelled.
                         Assert.Equal({1, 1}, From r In Rows("select iscancel from gltran where vochno='" & no & "'").Rows.Cast(Of DataRow)() Select CInt(r!iscancel))
                         Assert.Equal(0, Rows("select * from glmast where iscancel=1 and vochno<>'" & no & "'").Rows.Count)
                         ' After cancelling, the screen is emptied, with no number and no grid
                         ' rows.
                         Assert.Equal("", f.vochno.Text)
                         Assert.Equal(0, f.DataGridView1.Rows.Count)
                     End Sub)
    End Sub

    <Fact>
    Public Sub CancelledAndLockedVouchersShowTheirLabels()
        OnScreenWith(Sub()
                         AddVoucher(Month & "0001", Today.AddDays(-2), {"1001", 10D, 0D})
                         AddVoucher(Month & "0002", Today, {"1001", 10D, 0D})
                         AddVoucher(Month & "0003", Today, {"1001", 10D, 0D})
                         Sql("update glmast set iscancel=1 where vochno=@p0", Month & "0002")
                         Sql("update glmast set islocked=1 where vochno=@p0", Month & "0003")
                         ' A posting row dated yesterday places 0001 (two days ago) inside the
                         ' posted period, and today's vouchers outside it.
                         Sql("insert into adposting values(1,@p0)", Format(Today.AddDays(-1), "yyyyMMdd"))
                     End Sub, FormTag(linkdoc:=Month & "0001"),
                     Sub(f)
                         ' Five flags joined as "1" or "0": the cancel label, the locked label,
                         ' then whether Edit, Delete and Preview are enabled.
                         Dim state As Func(Of String) = Function() String.Concat(From c In New Object() {f.isCancel.Visible, f.islocked.Visible, f.cmdEdt.Enabled, f.cmdDel.Enabled, f.cmdPrvw.Enabled} Select If(c, "1", "0"))
                         ' 0001 lies in the posted period: the locked label shows and only Preview
                         ' is enabled, giving "01001".
                         Assert.Equal("01001", state())
                         Press(f.cmdNext)
                         ' The cancelled 0002 shows only its label, with Edit, Delete and Preview
                         ' all disabled.
                         Assert.Equal("10000", state())
                         Press(f.cmdNext)
                         ' 0003 carries islocked=1 and so shows the same state as the posted
                         ' voucher.
                         Assert.Equal("01001", state())
                         Sql("update glmast set islocked=0")
                         Sql("delete from adposting")
                         ' Prev then Next reloads 0003 after the changes. It now gives "00111": no
                         ' labels, and all three buttons enabled.
                         Press(f.cmdPrev)
                         Press(f.cmdNext)
                         Assert.Equal("00111", state())
                     End Sub)
    End Sub

    <Fact>
    Public Sub LinkedDocumentOpensWhenTheScreenLoads()
        OnScreenWith(AddressOf ThreeVouchers, FormTag(linkdoc:=Month & "0002"),
                     Sub(f)
                         Assert.Equal(Month & "0002", f.vochno.Text)
                         Assert.Equal("5001 1002", Codes(f))
                         ' A voucher opened through linkdoc can be edited straight away.
                         Assert.True(f.cmdEdt.Enabled)
                     End Sub)
    End Sub

    <Fact>
    Public Sub PrintShowsTheVoucherPage()
        OnScreenWith(Sub()
                         ThreeVouchers()
                         ' The remark holds &, < and >, so the page can only match if they are
                         ' HTML-escaped.
                         Sql("update gltran set remarks='Tea & coffee <office>' where vochno=@p0", Month & "0003")
                     End Sub, FormTag(linkdoc:=Month & "0003"),
                     Sub(f)
                         Dim page As String = Nothing
                         ' Checks the preview's branch, type and number fields. It then calls the
                         ' private ConvertToHtmlFile by reflection to get the page text, and
                         ' closes the window.
                         WhenOpen(Of ShowHTMLRpt)(Sub(r)
                                                      Assert.Equal("1 JV " & Month & "0003", r.brancode.Text & " " & r.doctype.Text & " " & r.docno.Text)
                                                      page = f.GetType().GetMethod("ConvertToHtmlFile", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, Nothing)
                                                      r.Close()
                                                  End Sub)
                         Press(f.cmdPrvw)
                         ' The page must contain the heading, the title, the "type -
                         ' branch-number" reference, the date as dd-MMM-yyyy, and each code and
                         ' account name in separate cells. It must also contain the escaped remark
                         ' and the 30.00 total in its bordered cell.
                         For Each part In {"<h1>Norrino Trading", "Journal Voucher", "JV - 1-" & Month & "0003", Format(Today, "dd-MMM-yyyy"),
                                           ">1002<", ">Bank Account<", ">4001<", ">Sales<", ">Tea &amp; coffee &lt;office&gt;<", "Total : </td><td align='right' valign='top' style='border: solid 1px blue;'>30.00</td>"}
                             Assert.Contains(part, page)
                         Next
                     End Sub)
    End Sub

End Class
