Imports System.Reflection

''' <summary>The rules the voucher jobs rest on.</summary>
Public Class RuleTests

    <Fact>
    Public Sub PeriodCheckTakesTheYearFromItsFirstDayUpToItsEnd()
        ' ChckPerd reads these shared year settings, so they must be set before each call.
        sYearFrom = #1/1/2026#
        sYearTo = #12/31/2026#
        sYearToExist = 1
        Assert.True(ChckPerd(#1/1/2026#))
        ' One minute before the first day is outside the period.
        Assert.False(ChckPerd(#12/31/2025 11:59:00 PM#))
        ' A time late on the last day still counts, so the end bound covers the whole day.
        Assert.True(ChckPerd(#12/31/2026 11:59:00 PM#))
        Assert.False(ChckPerd(#1/1/2027#))
        ' With no year end, there is no upper bound, but the start date still applies.
        sYearToExist = 0
        Assert.True(ChckPerd(#6/1/2030#))
        Assert.False(ChckPerd(#12/31/2025#))
    End Sub

    <Fact>
    Public Sub FormTagIsReadElementByElement()
        Para2Var(FormTag(access:="1010", linkdoc:="26120003"))
        Assert.Equal("MYSQL", dsnCompType)
        Assert.Equal(ConnStr, dsnCompStr)
        Assert.Equal(1, sCompCode)
        Assert.Equal(1, sBranCode)
        Assert.Equal("ADMIN", sUserId)
        Assert.Equal("Journal Voucher", sMenudesc)
        Assert.Equal("JV", sFormpara)
        Assert.Equal(CStr(Now.Year), sYearId)
        Assert.Equal("1010", sAccess)
        Assert.Equal("26120003", sLinkDoc)
        ' Every element is read again on each call. A CID that is not a number gives 0, and
        ' elements left out reset to 0 or empty instead of keeping the earlier call's values.
        Para2Var("<CID>x</CID><UID>CLERK</UID>")
        Assert.Equal(0, sCompCode)
        Assert.Equal(0, sBranCode)
        Assert.Equal("", dsnCompStr)
        Assert.Equal("CLERK", sUserId)
        Assert.Equal("x", GetElement("<A>x</A>", "<A>", "</A>"))
        Assert.Equal("", GetElement("<A></A>", "<A>", "</A>"))
        ' A missing closing or opening tag yields an empty string, the same as an empty element.
        Assert.Equal("", GetElement("<A>x", "<A>", "</A>"))
        Assert.Equal("", GetElement("<B>x</B>", "<A>", "</A>"))
    End Sub

    <Fact>
    Public Sub AccessRightsEnableTheirButtons()
        Dim no As String = Format(Today, "yyMM") & "0001"
        For Each access In {"1010", "0101"}
            OnScreenWith(Sub() AddVoucher(no, Today, {"1001", 10D, 0D}, {"4001", 0D, 10D}), FormTag(access:=access, linkdoc:=no),
                         Sub(f)
                             ' The access digits map in order to New, Edit, Delete and Preview. A
                             ' voucher is loaded so that Edit and Delete have something to act on.
                             Assert.Equal(access, String.Concat(From b In {f.cmdNew, f.cmdEdt, f.cmdDel, f.cmdPrvw} Select If(b.Enabled, "1", "0")))
                         End Sub)
        Next
    End Sub

    <Fact>
    Public Sub VoucherNumbersFollowTheBranchTypeAndMonth()
        ResetDb()
        Para2Var(FormTag())
        ' ChckGLVno needs the connection and company values from the tag and the setup in place
        ' before it can query.
        InitSetup()
        ' With no vouchers, the number is the date's yyMM followed by 0001.
        Assert.Equal("26120001", ChckGLVno(#12/5/2026#, "JV", 1))
        AddVoucher("26120001", #12/1/2026#)
        AddVoucher("26120007", #12/3/2026#)
        AddVoucher("26110050", #11/3/2026#)
        ' Rows of another branch or another voucher type do not count toward this sequence.
        Sql("insert into glmast(brancode,vochtype,vochno) values(2,'JV','26120020'),(1,'CR','26120030')")
        ' The highest number for this branch, type and month plus one: 0007 becomes 0008, and the
        ' gap is not filled. The other month's 0050 becomes 0051.
        Assert.Equal("26120008", ChckGLVno(#12/5/2026#, "JV", 1))
        Assert.Equal("26110051", ChckGLVno(#11/30/2026#, "JV", 1))
    End Sub

    <Fact>
    Public Sub AmountCellsTakeDigitsAndOnePoint()
        OnScreen(FormTag(), Sub(f)
                                Press(f.cmdNew)
                                Press(f.BAdd)
                                Dim g As DataGridView = f.DataGridView1
                                Dim typed As New Text.StringBuilder
                                g.CurrentCell = g.Rows(0).Cells("dramount")
                                g.BeginEdit(True)
                                Dim box As TextBox = g.EditingControl
                                box.Text = ""
                                ' Each character goes through the cell's key filter. Digits, the
                                ' first point and backspace pass, while the letter, the second
                                ' point and the minus sign are refused.
                                For Each c In "1a2.5.0-" & ChrW(8)
                                    Dim e As New KeyPressEventArgs(c)
                                    box.GetType().GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, {e})
                                    ' Only key presses left unhandled reach the box.
                                    If Not e.Handled Then box.AppendText(c) : typed.Append(c)
                                Next
                                Assert.Equal("12.50" & ChrW(8), typed.ToString())
                                ' With decimals turned off, even a first point is refused.
                                CType(g.Columns("dramount"), DataGridViewNumericTextBoxColumn).AllowDecimal = False
                                Dim dot As New KeyPressEventArgs("."c)
                                box.GetType().GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, {dot})
                                Assert.True(dot.Handled)
                                g.CancelEdit()
                            End Sub)
    End Sub

End Class
