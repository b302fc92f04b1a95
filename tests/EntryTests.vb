''' <summary>Voucher entry on the screen: new, lines, lookups, totals, save, edit, undo, copy, close.</summary>
Public Class EntryTests

    ''' <summary>
    ''' Two-digit year then two-digit month of today, the prefix the tests expect on every voucher
    ''' number saved in the current month, followed by a four-digit sequence such as 0001.
    ''' </summary>
    Private Shared ReadOnly ThisMonth As String = Format(Today, "yyMM")

    ''' <summary>
    ''' Goes through the grid's own edit path: BeginEdit creates the editing control, its text is
    ''' set, and EndEdit commits it, so the screen reacts to the cell as it would after real typing.
    ''' A cell that cannot enter edit mode leaves EditingControl as Nothing and this call fails.
    ''' </summary>
    Friend Shared Sub Type(ByVal f As NorriNo, ByVal row As Integer, ByVal col As String, ByVal text As String)
        Dim g As DataGridView = f.DataGridView1
        g.CurrentCell = g.Rows(row).Cells(col)
        g.BeginEdit(True)
        g.EditingControl.Text = text
        g.EndEdit()
    End Sub

    ''' <summary>Adds a line with Add and types its code and amounts.</summary>
    Friend Shared Sub AddLine(ByVal f As NorriNo, ByVal code As String, ByVal debit As String, ByVal credit As String)
        Press(f.BAdd)
        ' The grid keeps a trailing placeholder row for new entries, so the line just added by
        ' BAdd is second from the end; with two lines Rows.Count is 3 and the new line is row 1.
        Dim row As Integer = f.DataGridView1.Rows.Count - 2
        Type(f, row, "acctcode", code)
        Type(f, row, "dramount", debit)
        Type(f, row, "cramount", credit)
    End Sub

    ''' <summary>
    ''' CurrentCell is set before CellClick is raised, as in a real click, so handlers that read the
    ''' current cell see the clicked row. OnCellClick is protected, so Raise calls it by reflection.
    ''' </summary>
    Private Shared Sub Click(ByVal f As NorriNo, ByVal row As Integer, ByVal col As String)
        f.DataGridView1.CurrentCell = f.DataGridView1.Rows(row).Cells(col)
        Raise(f.DataGridView1, "OnCellClick", New DataGridViewCellEventArgs(f.DataGridView1.Columns(col).Index, row))
    End Sub

    ''' <summary>
    ''' Raises KeyDown on the grid itself with F2; in these tests that key opens the lookup window
    ''' for the current cell's column.
    ''' </summary>
    Private Shared Sub F2(ByVal f As NorriNo, ByVal row As Integer, ByVal col As String)
        f.DataGridView1.CurrentCell = f.DataGridView1.Rows(row).Cells(col)
        Raise(f.DataGridView1, "OnKeyDown", New KeyEventArgs(Keys.F2))
    End Sub

    ''' <summary>Picks the row holding value in the next FindWind and records its caption.</summary>
    Friend Shared Sub PickInFindWind(ByVal value As String, ByVal captions As List(Of String))
        ' WhenOpen only starts a timer and returns, so this must be called before the F2 or click
        ' that opens the lookup, because that call blocks inside the dialog's modal loop until
        ' cmdOK closes it.
        WhenOpen(Of FindWind)(Sub(w)
                                  ' The caption shows which lookup list opened, accounts or
                                  ' projects.
                                  captions.Add(w.Text)
                                  ' Matches the value against every cell's text, so either a code
                                  ' ("1002") or a description ("Second Project") selects the row.
                                  ' First throws when nothing matches, which fails the step.
                                  Dim row As DataGridViewRow = w.DataGridView1.Rows.Cast(Of DataGridViewRow)().First(Function(r) r.Cells.Cast(Of DataGridViewCell)().Any(Function(c) c.Value.ToString() = value))
                                  w.DataGridView1.CurrentCell = row.Cells(0)
                                  w.cmdOK.PerformClick()
                              End Sub)
    End Sub

    ''' <summary>
    ''' Debit total, credit total and difference as the screen shows them, for example "1,250.50
    ''' 1,000.00 250.50".
    ''' </summary>
    Private Shared Function Totals(ByVal f As NorriNo) As String
        Return f.Tdramount.Text & " " & f.Tcramount.Text & " " & f.DiffAmnt.Text
    End Function

    <Fact>
    Public Sub NewTakesLinesThatAddAndDeleteChange()
        OnScreen(FormTag(), Sub(f)
                                Press(f.cmdNew)
                                Assert.Equal("**NEW**", f.vochno.Text)
                                Assert.Equal(Today, f.vochdate.Value.Date)
                                Assert.False(f.DataGridView1.ReadOnly)
                                AddLine(f, "1001", "100", "0")
                                AddLine(f, "4001", "0", "40")
                                ' Two lines plus the placeholder row.
                                Assert.Equal(3, f.DataGridView1.Rows.Count)
                                ' BDel removes the current row, so the 4001 line goes and the 1001
                                ' line stays as row 0.
                                f.DataGridView1.CurrentCell = f.DataGridView1.Rows(1).Cells("acctcode")
                                Press(f.BDel)
                                Assert.Equal(2, f.DataGridView1.Rows.Count)
                                Assert.Equal("1001", f.DataGridView1.Rows(0).Cells("acctcode").Value)
                                ' Only the 100 debit remains, so the difference is 100 - 0 =
                                ' 100.00.
                                Assert.Equal("100.00 0.00 100.00", Totals(f))
                            End Sub)
    End Sub

    <Fact>
    Public Sub LinesFillDescriptionsAndLookUpCodes()
        OnScreen(FormTag(), Sub(f)
                                Dim captions As New List(Of String)
                                Press(f.cmdNew)
                                Press(f.BAdd)
                                ' Committing a valid account code fills its description from the
                                ' accounts table loaded by ResetDb.
                                Type(f, 0, "acctcode", "1001")
                                Assert.Equal("Cash in Hand", f.DataGridView1.Rows(0).Cells("acctdesc").Value)
                                PickInFindWind("1002", captions)
                                F2(f, 0, "acctcode")
                                Assert.Equal("1002", f.DataGridView1.Rows(0).Cells("acctcode").Value)
                                Assert.Equal("Bank Account", f.DataGridView1.Rows(0).Cells("acctdesc").Value)
                                PickInFindWind("5001", captions)
                                ' Clicking the h_acctcode column opens the same accounts lookup as
                                ' F2. The pick replaces both the code and the description.
                                Click(f, 0, "h_acctcode")
                                Assert.Equal("Office Expenses", f.DataGridView1.Rows(0).Cells("acctdesc").Value)
                                Type(f, 0, "projcode", "1")
                                Assert.Equal("General Project", f.DataGridView1.Rows(0).Cells("projdesc").Value)
                                ' The project row is added while the screen is open, and the
                                ' lookup below is expected to list it.
                                Sql("insert into glprojects values(1,2,'Second Project',0)")
                                PickInFindWind("Second Project", captions)
                                F2(f, 0, "projcode")
                                ' The picked code lands in the cell as the string "2".
                                Assert.Equal("2", f.DataGridView1.Rows(0).Cells("projcode").Value)
                                Assert.Equal("Second Project", f.DataGridView1.Rows(0).Cells("projdesc").Value)
                                PickInFindWind("General Project", captions)
                                Click(f, 0, "h_projcode")
                                Assert.Equal("General Project", f.DataGridView1.Rows(0).Cells("projdesc").Value)
                                ' Two account lookups, then two project lookups, in the order they
                                ' were opened.
                                Assert.Equal({"Find : Accounts", "Find : Accounts", "Find : Projects", "Find : Projects"}, captions)
                            End Sub)
    End Sub

    <Fact>
    Public Sub NarrationPanelWritesTrimmedTextBack()
        OnScreen(FormTag(), Sub(f)
                                Press(f.cmdNew)
                                Press(f.BAdd)
                                Press(f.BAdd)
                                ' Clicking h_remarks on row 0 opens the narration panel for that
                                ' row.
                                Click(f, 0, "h_remarks")
                                Assert.True(f.ShowRemarks.Visible)
                                f.remarks.Text = "  office rent  "
                                ' The current cell moves to row 1 before the panel is closed, yet
                                ' the text is expected on row 0: the panel writes back to the row
                                ' it was opened for. Row 1 stays Nothing.
                                f.DataGridView1.CurrentCell = f.DataGridView1.Rows(1).Cells("acctcode")
                                f.Button1.PerformClick()
                                Assert.False(f.ShowRemarks.Visible)
                                Assert.Equal("office rent", f.DataGridView1.Rows(0).Cells("remarks").Value)
                                Assert.Null(f.DataGridView1.Rows(1).Cells("remarks").Value)
                            End Sub)
    End Sub

    <Fact>
    Public Sub LineCheckShowsItsMessage()
        OnScreen(FormTag(), Sub(f)
                                Press(f.cmdNew)
                                Press(f.BAdd)
                                Type(f, 0, "acctcode", "9999")
                                ' An account code missing from the accounts table.
                                Assert.Equal("Invalid Code, please enter a valid one!", f.txtMessage.Text)
                                Type(f, 0, "acctcode", "1000")
                                ' An existing code that is a control account is refused with its
                                ' own message.
                                Assert.Equal("Entry is not allowed in Control Account!", f.txtMessage.Text)
                                Type(f, 0, "acctcode", "1001")
                                ' A valid code resets the message to a single space, not to an
                                ' empty string.
                                Assert.Equal(" ", f.txtMessage.Text)
                                Type(f, 0, "projcode", "7")
                                ' An unknown project code gives the same message as an unknown
                                ' account.
                                Assert.Equal("Invalid Code, please enter a valid one!", f.txtMessage.Text)
                            End Sub)
    End Sub

    <Fact>
    Public Sub TotalsFollowTheLines()
        OnScreen(FormTag(), Sub(f)
                                Press(f.cmdNew)
                                AddLine(f, "1001", "1250.5", "0")
                                ' The typed 1250.5 is shown with a thousands separator and two
                                ' decimals.
                                Assert.Equal("1,250.50 0.00 1,250.50", Totals(f))
                                AddLine(f, "4001", "0", "1000")
                                Assert.Equal("1,250.50 1,000.00 250.50", Totals(f))
                                ' Retyping row 1's credit replaces its old 1000, so the totals
                                ' come from the current lines: 1250.50 - 1250.50 = 0.00.
                                Type(f, 1, "cramount", "1250.50")
                                Assert.Equal("1,250.50 1,250.50 0.00", Totals(f))
                            End Sub)
    End Sub

    <Fact>
    Public Sub SaveNumbersAndWritesTheVoucher()
        OnScreen(FormTag(), Sub(f)
                                Press(f.cmdNew)
                                AddLine(f, "1001", "100", "0")
                                AddLine(f, "4001", "0", "100")
                                ' The third line has debit and credit both 5, so it nets to zero
                                ' and is not among the stored lines checked below.
                                Press(f.BAdd)
                                Type(f, 2, "dramount", "5")
                                Type(f, 2, "cramount", "5")
                                Press(f.cmdSav)
                                ' ResetDb left no vouchers, so the first save of the month gets
                                ' sequence 0001.
                                Assert.Equal(ThisMonth & "0001", f.vochno.Text)
                                Assert.False(f.cmdSav.Enabled)
                                Assert.True(f.cmdEdt.Enabled)
                                ' Two rows remain after saving, although three lines were typed.
                                Assert.Equal(2, f.DataGridView1.Rows.Count)
                                ' The entry user comes from the UID in the form tag.
                                Assert.Equal("ADMIN", f.entruser.Text)
                                Dim head As DataTable = Rows("select * from glmast")
                                Assert.Equal(1, head.Rows.Count)
                                Assert.Equal(Today, head.Rows(0)!vochdate)
                                Assert.Equal("ADMIN", head.Rows(0)!entruser)
                                Assert.Equal("ADMIN", head.Rows(0)!updtuser)
                                Dim lines As DataTable = Rows("select tranno,acctcode,amount,drcrtype,drcrsign,dramount,cramount from gltran where vochno='" & f.vochno.Text & "' order by tranno")
                                ' Each line's signed side: the debit line is D with sign 1 and the
                                ' credit line is C with sign -1. Amount is always the positive
                                ' size of the line.
                                Assert.Equal({"1 1001 100.00 D 1 100.00 0.00", "2 4001 100.00 C -1 0.00 100.00"},
                                             lines.Rows.Cast(Of DataRow)().Select(Function(r) String.Join(" ", r.ItemArray)))
                                Press(f.cmdNew)
                                AddLine(f, "5001", "30", "0")
                                AddLine(f, "1001", "0", "30")
                                Press(f.cmdSav)
                                ' A second voucher in the same month takes the next sequence.
                                Assert.Equal(ThisMonth & "0002", f.vochno.Text)
                            End Sub)
    End Sub

    <Fact>
    Public Sub SaveRefusesWithItsMessageAndWritesNothing()
        OnScreen(FormTag(), Sub(f)
                                Press(f.cmdNew)
                                ' Registered before the press, because the message box blocks Save
                                ' until it is answered. The same list is passed to each later
                                ' Answer, so the messages build up in order.
                                Dim said As List(Of String) = Answer("OK")
                                Press(f.cmdSav)
                                AddLine(f, "1001", "100", "0")
                                ' The last day of the previous year lies outside the financial
                                ' year opened from the form tag.
                                f.vochdate.Value = New Date(Today.Year - 1, 12, 31)
                                Answer("OK", said)
                                Press(f.cmdSav)
                                f.vochdate.Value = Today
                                ' Today becomes a posted date, so today's voucher falls in a
                                ' posted period.
                                Sql("insert into adposting values(1,@p0)", Format(Today, "yyyyMMdd"))
                                Answer("OK", said)
                                Press(f.cmdSav)
                                ' The posting date moves back one day, so today is no longer
                                ' posted and only the imbalance is left.
                                Sql("update adposting set postdate=@p0", Format(Today.AddDays(-1), "yyyyMMdd"))
                                Answer("OK", said)
                                Press(f.cmdSav)
                                ' The date and posting checks each won over the still unbalanced
                                ' voucher, so both run before the balance check.
                                Assert.Equal({"No Child Transactions exist, save will not process further", "Invalid Date", "Cannot delete transactions in Posted Period", "Difference must be NIL in order to save the voucher"}, said)
                                Assert.Equal(0, Rows("select * from glmast").Rows.Count)
                                Assert.Equal(0, Rows("select * from gltran").Rows.Count)
                                AddLine(f, "4001", "0", "100")
                                Press(f.cmdSav)
                                ' The refused saves used no number, so the first real save still
                                ' gets 0001.
                                Assert.Equal(ThisMonth & "0001", f.vochno.Text)
                                Assert.Equal(2, Rows("select * from gltran").Rows.Count)
                            End Sub)
    End Sub

    <Fact>
    Public Sub EditRewritesTheLinesAndUndoDropsEdits()
        Dim no As String = ThisMonth & "0001"
        ' The voucher is stored before the screen opens, and linkdoc makes the screen open showing
        ' it.
        OnScreenWith(Sub() AddVoucher(no, Today, {"1001", 50D, 0D}, {"4001", 0D, 50D}), FormTag(linkdoc:=no),
                     Sub(f)
                         Press(f.cmdEdt)
                         Type(f, 0, "dramount", "75")
                         ' cmdRev drops the unsaved edit and restores the stored amounts and
                         ' totals.
                         Press(f.cmdRev)
                         Assert.Equal("50.00", f.DataGridView1.Rows(0).Cells("dramount").Value)
                         Assert.Equal("50.00 50.00 0.00", Totals(f))
                         Press(f.cmdEdt)
                         Type(f, 0, "dramount", "75")
                         Type(f, 1, "cramount", "75")
                         Press(f.cmdSav)
                         ' Saving an edited voucher keeps its number and rewrites its lines in
                         ' place. The header stays a single row.
                         Assert.Equal(no, f.vochno.Text)
                         Assert.Equal({"1001 75.00 0.00", "4001 0.00 75.00"},
                                      Rows("select acctcode,dramount,cramount from gltran order by tranno").Rows.Cast(Of DataRow)().Select(Function(r) String.Join(" ", r.ItemArray)))
                         Assert.Equal(1, Rows("select * from glmast").Rows.Count)
                     End Sub)
    End Sub

    <Fact>
    Public Sub CopyKeepsTheLinesUnderANewNumber()
        Dim no As String = ThisMonth & "0001"
        OnScreenWith(Sub() AddVoucher(no, Today, {"1001", 50D, 0D}, {"4001", 0D, 50D}), FormTag(linkdoc:=no),
                     Sub(f)
                         ' Copy keeps the lines but marks the voucher as new and unsaved.
                         Press(f.cmdCopy)
                         Assert.Equal("**NEW**", f.vochno.Text)
                         Assert.Equal("4001", f.DataGridView1.Rows(1).Cells("acctcode").Value)
                         Press(f.cmdSav)
                         ' 0001 is already taken, so the copy gets 0002, and the original's two
                         ' lines are untouched.
                         Assert.Equal(ThisMonth & "0002", f.vochno.Text)
                         Assert.Equal(2, Rows("select * from gltran where vochno='" & f.vochno.Text & "'").Rows.Count)
                         Assert.Equal(2, Rows("select * from gltran where vochno='" & no & "'").Rows.Count)
                     End Sub)
    End Sub

    <Fact>
    Public Sub EnterMovesOnAndCloseClosesTheScreen()
        Dim closed As Boolean = False
        ' Split into steps because SendKeys only queues keystrokes. They are handled by the
        ' message loop after the step returns, and the next step runs on a later tick once the
        ' screen is active again.
        OnScreen(FormTag(),
                 Sub(f)
                     AddHandler f.FormClosed, Sub() closed = True
                     Press(f.cmdNew)
                     ' New puts the focus on the date field.
                     Assert.Same(f.vochdate, f.ActiveControl)
                     SendKeys.Send("{ENTER}")
                 End Sub,
                 Sub(f)
                     Assert.NotSame(f.vochdate, f.ActiveControl)
                     f.vochno.Focus()
                     Assert.Same(f.vochno, f.ActiveControl)
                     SendKeys.Send("{ENTER}")
                 End Sub,
                 Sub(f)
                     Assert.NotSame(f.vochno, f.ActiveControl)
                     ' The test expects FormClosed to have fired by the time the exit click
                     ' returns.
                     Press(f.cmdExt)
                     Assert.True(closed)
                 End Sub)
    End Sub

End Class
