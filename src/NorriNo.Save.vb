' Saves, reloads and steps through a voucher made of one header row in glmast and its detail lines
' in gltran, keyed by branch code, voucher type and voucher number. The save handler runs
' validation first, then makes sure the header exists and updates it, then flags the old detail
' lines as cancelled, inserts the grid rows as new lines in one batch, and finally deletes the
' flagged lines. If the batch fails, the flags are cleared again so the old lines remain. The
' form-level fields mQuery, misErrors, mErrMessage, AddMode and CurRec carry state between these
' steps and the other handlers. The navigation buttons pick a voucher number by text comparison
' and reload it through InitReco.
Imports System.IO
Imports Microsoft.Win32
Imports System.Data
Imports MySql.Data.MySqlClient

Partial Public Class NorriNo
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each check adds to misErrors and the handler stops at the next "If misErrors &gt; 0" exit,
    ''' so nothing is written to the database until every validation has passed.
    ''' </summary>
    Private Sub cmdsav_Click(sender As System.Object, e As System.EventArgs) Handles cmdSav.Click
        Dim mChckPerd As Boolean

        ' misErrors starts clear, so a save refused earlier does not block this one.
        misErrors = VariantType.Empty
        ' Runs before any check, and DiffAmnt.Text is tested further down.
        RefrTotal()

        mChckPerd = ChckPerd(vochdate.Value)
        If mChckPerd = False Then
            MsgBox("Invalid Date", MsgBoxStyle.OkOnly, "WARNING")
            misErrors = misErrors + 1
        End If

        If misErrors > 0 Then Exit Sub

        Dim mFmtdt As String
        mFmtdt = Format(vochdate.Value, "yyyyMMdd")

        Dim mLastDt As String = ""
        ' Returns the latest posting date as text. An empty result means there is no posting date
        ' to compare against, so the period check is skipped.
        mLastDt = getitem(dsnCompType, dsnCompStr, "select max(postdate) as postdate from adposting ")

        If IsDBNull(mLastDt) Then
        Else
            If Len(Trim(mLastDt)) <= 0 Then
            Else
                ' The comparison is textual. With fixed-width yyyyMMdd text on both sides, text
                ' order matches date order. Equality also blocks the save, so a voucher dated on
                ' the last posted day is refused.
                If mFmtdt <= Trim(mLastDt) Then
                    MsgBox("Cannot delete transactions in Posted Period", MsgBoxStyle.OkOnly, "WARNING")
                    misErrors = misErrors + 1
                End If
            End If
        End If
        If misErrors > 0 Then Exit Sub

        ' The counter is reset before the second group of checks. Each check is guarded by
        ' misErrors <= 0, so only the first failing message is shown.
        misErrors = Nothing
        If misErrors <= 0 And IsDBNull(Me.vochdate.Value) = True Then
            MsgBox("Date not properly entered!", MsgBoxStyle.OkOnly, "WARNING")
            misErrors = misErrors + 1
        End If
        If misErrors <= 0 And Val(DiffAmnt.Text) <> 0 Then
            MsgBox("Difference must be NIL in order to save the voucher", MsgBoxStyle.OkOnly, "WARNING")
            misErrors = misErrors + 1
        End If

        ' A grid that holds only the new-entry placeholder row counts as having no lines.
        If misErrors <= 0 And (DataGridView1.Rows.Count <= 0 OrElse DataGridView1.Rows(0).IsNewRow) Then
            MsgBox("No Child Transactions exist, save will not process further", MsgBoxStyle.OkOnly, "WARNING")
            misErrors = misErrors + 1
        End If

        If misErrors > 0 Then Exit Sub

        txtMessage.Text = ""
        misErrors = Nothing
        mErrMessage = ""
        ' A blank or "**NEW**" number is replaced by one from ChckGLVno, built from date, type and
        ' branch. Every later query reads vochno.Text, so they all use this number.
        If Len(Trim(vochno.Text)) <= 0 Or vochno.Text = "**NEW**" Then
            vochno.Text = ChckGLVno(Me.vochdate.Value, Me.vochtype.Text, Me.brancode.Text)
        End If

        mQuery = "brancode=" & Val(brancode.Text) & " and  vochtype='" & SqlText(Trim(Me.vochtype.Text)) & "' "
        mQuery = mQuery & "and vochno='" & SqlText(Trim(Me.vochno.Text)) & "' "
        ' The insert stores only the key and the creation audit fields. The update below fills the
        ' remaining columns for both new and existing headers.
        If check_tranexist(dsnCompType, dsnCompStr, "glmast", mQuery) Then
        Else
            mQuery = "Insert Into glmast(brancode,vochtype,vochno,"
            mQuery = mQuery & "iscancel,cancuser,cancdttm,entruser,entrdttm) "

            mQuery = mQuery & "Values(" & Val(brancode.Text) & ",'" & SqlText(vochtype.Text) & "',"
            mQuery = mQuery & "'" & SqlText(Trim(Me.vochno.Text)) & "',"
            mQuery = mQuery & "0,'','','" & SqlText(sUserId) & "','" & Format(Now, "yyyyMMdd HH:mm") & "'"
            mQuery = mQuery & ")"

            mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
            If Len(Trim(mErrMessage)) <= 0 Then
                CurRec = VariantType.Null
            Else
                MsgBox(mQuery & " - " & mErrMessage)
                Exit Sub
            End If
        End If

        ' mErrMessage is empty here either because it was cleared before the key check or because
        ' the insert succeeded.
        If Len(Trim(mErrMessage)) <= 0 Then
            mQuery = "Update glmast Set "

            mQuery = mQuery & "vochdate='" & Format(Me.vochdate.Value, "yyyy-MM-dd") & "',"
            mQuery = mQuery & "corrcode='',"
            mQuery = mQuery & "cheqno='',"
            mQuery = mQuery & "cheqdate='',"
            mQuery = mQuery & "cheqdrwn='',"
            mQuery = mQuery & "iscancel=0,cancuser='',cancdttm='',"
            mQuery = mQuery & "docname='" & SqlText(Trim(docname.Text)) & "',"

            mQuery = mQuery & "updtuser='" & SqlText(sUserId) & "',"
            mQuery = mQuery & "updtdttm='" & Format(Now, "yyyyMMdd HH:mm") & "' "

            mQuery = mQuery & "where brancode=" & Val(brancode.Text) & " and  vochtype='" & SqlText(vochtype.Text) & "' and vochno='" & SqlText(vochno.Text) & "' "
            mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
            If Len(Trim(mErrMessage)) <= 0 Then
            Else
                MsgBox(mQuery & " - " & mErrMessage)
                Exit Sub
            End If

        End If

        ' Old lines are soft-cancelled rather than deleted, because new lines are inserted with
        ' iscancel=0. The later delete of iscancel=1 rows then removes only the old set, and a
        ' failed insert can still restore it.
        mQuery = "update gltran set iscancel=1 "
        mQuery = mQuery & "Where brancode=" & Val(brancode.Text) & " and  vochtype='" & SqlText(vochtype.Text) & "' and vochno='" & SqlText(vochno.Text) & "' "

        mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
        If Len(Trim(mErrMessage)) > 0 Then
            MsgBox(mQuery & " - " & mErrMessage)
            Exit Sub
        End If

        Dim mUpdates As String = ""
        mtranno = 0
        Dim c As Integer
        Dim mDebit As Double = 0
        Dim mCredit As Double = 0
        Dim mDifference As Double = 0

        ' Rows without an account code are skipped, including the placeholder row. tranno counts
        ' only the rows written, starting at 1.
        For c = 0 To DataGridView1.Rows.Count - 1
            If IsDBNull(DataGridView1.Rows(c).Cells("acctcode").Value) = True Or IsNothing(DataGridView1.Rows(c).Cells("acctcode").Value) Then
                Continue For
            End If

            mDebit = 0
            If IsDBNull(DataGridView1.Rows(c).Cells("dramount").Value) = True Then
            Else
                ' Commas are stripped because Val stops at the first character it cannot read. For
                ' example, "1,250.50" becomes 1250.5 instead of 1.
                mDebit = Val(Replace(DataGridView1.Rows(c).Cells("dramount").Value, ",", ""))
            End If

            mCredit = 0
            If IsDBNull(DataGridView1.Rows(c).Cells("cramount").Value) = True Then
            Else
                mCredit = Val(Replace(DataGridView1.Rows(c).Cells("cramount").Value, ",", ""))
            End If

            ' A row holding both sides is stored as its net amount. Debit 100 with credit 30 gives
            ' 70, written as amount 70, 'D', sign 1, dramount 70, cramount 0. Debit 0 with credit
            ' 40 gives -40, written as 'C', -1, dramount 0, cramount 40.
            mDifference = mDebit - mCredit

            ' A row with both amounts zero produces no insert and does not use up a tranno.
            If mDebit <> 0 Or mCredit <> 0 Then

                mtranno = mtranno + 1

                mUpdates = mUpdates & "Insert Into gltran(brancode,vochtype,vochno,tranno,"
                mUpdates = mUpdates & "vochdate,acctcode,refno,remarks,acctcorr,"

                mUpdates = mUpdates & "projcode,projdesc,"

                mUpdates = mUpdates & "amount,drcrtype,drcrsign,dramount,cramount,"
                mUpdates = mUpdates & "iscancel) "

                mUpdates = mUpdates & "Values(" & Val(brancode.Text) & ",'" & SqlText(vochtype.Text) & "','" & SqlText(vochno.Text) & "'," & mtranno & ","
                mUpdates = mUpdates & "'" & Format(vochdate.Value, "yyyy-MM-dd") & "',"

                If IsDBNull(DataGridView1.Rows(c).Cells("acctcode").Value) = True Then
                    mUpdates = mUpdates & "'',"
                Else
                    mUpdates = mUpdates & "'" & SqlText(DataGridView1.Rows(c).Cells("acctcode").Value) & "',"
                End If

                If IsDBNull(DataGridView1.Rows(c).Cells("refno").Value) = True Then
                    mUpdates = mUpdates & "'',"
                Else
                    ' Single quotes are removed from reference, remarks and project text before
                    ' escaping, so these columns never contain quotes.
                    mUpdates = mUpdates & "'" & SqlText(Trim(Replace(DataGridView1.Rows(c).Cells("refno").Value, "'", ""))) & "',"
                End If

                If IsDBNull(DataGridView1.Rows(c).Cells("remarks").Value) = True Then
                    mUpdates = mUpdates & "'',"
                Else
                    mUpdates = mUpdates & "'" & SqlText(Trim(Replace(DataGridView1.Rows(c).Cells("remarks").Value, "'", ""))) & "',"
                End If

                ' acctcorr is always written empty.
                mUpdates = mUpdates & "'',"
                If IsDBNull(DataGridView1.Rows(c).Cells("projcode").Value) = True Then
                    mUpdates = mUpdates & "0,"
                Else
                    mUpdates = mUpdates & Val(DataGridView1.Rows(c).Cells("projcode").Value) & ","
                End If

                If IsDBNull(DataGridView1.Rows(c).Cells("projdesc").Value) = True Then
                    mUpdates = mUpdates & "'',"
                Else
                    mUpdates = mUpdates & "'" & SqlText(Trim(Replace(DataGridView1.Rows(c).Cells("projdesc").Value, "'", ""))) & "',"
                End If


                mUpdates = mUpdates & Math.Abs(mDifference) & ","
                ' Equal nonzero debit and credit give a difference of 0, which takes the debit
                ' branch and stores amount 0.
                If mDifference >= 0 Then
                    '---DEBIT TYPE
                    mUpdates = mUpdates & "'D',1,"
                    mUpdates = mUpdates & Math.Abs(mDifference) & ",0,"
                Else
                    '---CREDIT TYPE
                    mUpdates = mUpdates & "'C',-1,"
                    mUpdates = mUpdates & "0," & Math.Abs(mDifference) & ","
                End If

                ' Each insert ends with ";", so all lines reach the database in a single exec_sql
                ' call.
                mUpdates = mUpdates & "0);"
            End If
        Next

        ' At this point mErrMessage holds the result of the cancel-flag update.
        If Len(Trim(mErrMessage)) <= 0 Then
            If Len(mUpdates) > 0 Then
                Dim mUpdErrMsg As String = ""

                ' On failure, iscancel is set back to 0 on every gltran row for this voucher key,
                ' and the statement is shown together with the error.
                mUpdErrMsg = exec_sql(dsnCompType, dsnCompStr, mUpdates)
                If Len(Trim(mUpdErrMsg)) > 0 Then
                    mQuery = "update gltran set iscancel=0 "
                    mQuery = mQuery & "Where brancode=" & Val(brancode.Text) & " and  vochtype='" & SqlText(vochtype.Text) & "' and vochno='" & SqlText(vochno.Text) & "' "
                    mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                    If Len(Trim(mErrMessage)) > 0 Then
                        MsgBox(mQuery & " - " & mErrMessage)
                        Exit Sub
                    End If
                    MsgBox(mUpdErrMsg & " - " & mUpdates)
                    Exit Sub
                End If

            End If
        End If

        If Len(Trim(mErrMessage)) <= 0 Then
            ' Removes the old lines flagged earlier. It runs only after the new batch succeeded or
            ' when there were no lines to insert.
            mQuery = "Delete From gltran Where iscancel=1 "
            mQuery = mQuery & "and brancode=" & Val(brancode.Text) & " and  vochtype='" & SqlText(vochtype.Text) & "' and vochno='" & SqlText(vochno.Text) & "' "
            mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
            If Len(Trim(mErrMessage)) > 0 Then
                MsgBox(mQuery & " - " & mErrMessage)
                Exit Sub
            End If
        End If


        '---------SAVING DOCUMENTS IF ALLOWED
        If sdocs_attachments >= 1 Then
            ' The flag is cleared before uploading, so each flagged document is sent at most once.
            ' The upload runs only if the named file exists in the documents folder under
            ' sStartupPath.
            If mSaveDoc = True Then
                mSaveDoc = False

                Me.Cursor = Cursors.WaitCursor
                If File.Exists(sStartupPath & "\documents\" & Trim(docname.Text)) = True Then
                    Dim mFTPfilename As String
                    ' The remote name joins branch, type, number and document name with
                    ' underscores, so the same document name can be stored for different vouchers
                    ' without clashing.
                    mFTPfilename = Trim(brancode.Text) & "_" & Trim(vochtype.Text) & "_" & Trim(vochno.Text) & "_" & Trim(docname.Text)
                    sErrMessage = UploadFile(sStartupPath & "\documents\" & Trim(docname.Text), MFTP_HostName_Docs & "/" & mFTPfilename, MFTP_UserName_Docs, _
                                                    MFTP_Password_Docs)
                    Me.Cursor = Cursors.Default
                    If Len(Trim(sErrMessage)) <= 0 Then
                        MsgBox("Backup File [" & sStartupPath & "\documents\" & Trim(docname.Text) & "] successfully uploaded to ftp.......")
                    Else
                        MsgBox(sErrMessage)
                    End If
                End If
                Me.Cursor = Cursors.Default
            End If
        End If

        ' On success, the voucher date is kept in mCurrDate and the add/record state is cleared
        ' before the form is refreshed and reactivated.
        If Len(Trim(mErrMessage)) > 0 Then
            misErrors = misErrors + 1
            txtMessage.Text = mErrMessage
            MsgBox("Saving Failed ...... " & Trim(mErrMessage))
        Else
            mCorrCode = ""
            mCurrDate = Me.vochdate.Value
            AddMode = Nothing
            CurRec = VariantType.Null
            RefrForm()
            ActiForm()
        End If
    End Sub

    ''' <summary>
    ''' Discards edits by clearing the record and add state and reloading through InitReco.
    ''' </summary>
    Private Sub cmdrev_Click(sender As System.Object, e As System.EventArgs) Handles cmdRev.Click
        CurRec = Nothing
        AddMode = Nothing
        InitReco()
    End Sub

    Private Sub cmdFind_Click(sender As System.Object, e As System.EventArgs)
        TabControl1.SelectedTab = TabPage1

        Dim mhsearch As String = ""
        ' HelpShow returns the chosen voucher number. An empty result leaves the form unchanged.
        mhsearch = HelpShow("vochno", Me.Name, vochtype.Text, "vochno", CInt(Val(brancode.Text)), "")
        If Len(Trim(mhsearch)) = 0 Then
        Else
            vochno.Text = mhsearch
            AddMode = Nothing
            InitReco()
        End If
    End Sub

    Private Sub cmdPrev_Click(sender As System.Object, e As System.EventArgs) Handles cmdPrev.Click
        TabControl1.SelectedTab = TabPage1

        Dim mprevrec As String = ""

        ' "Previous" means the greatest number below the current one in text order, so "10" sorts
        ' before "9" unless numbers share a width.
        mQuery = "select max(vochno) as vochno From glmast Where brancode=" & Val(brancode.Text) & " and  vochtype='" & SqlText(vochtype.Text) & "' and vochno<'" & SqlText(vochno.Text) & "' "
        ' A nonzero sReportLimitDays limits navigation to vouchers dated within that many days
        ' before now.
        If sReportLimitDays <> 0 Then
            Dim CurDt As DateTime = Now.AddDays(-sReportLimitDays)
            mQuery = mQuery & "and vochdate>='" & Format(CurDt, sDtQuery) & "' "
        End If

        Dim gridDt As DataTable
        gridDt = getdata(dsnCompType, dsnCompStr, mQuery)
        If gridDt.Rows.Count <= 0 Then
        Else
            ' MAX over no matching rows returns one row with NULL. That becomes an empty string,
            ' so the current voucher stays loaded.
            mprevrec = IIf(IsDBNull(gridDt.Rows(0)("vochno")), "", gridDt.Rows(0)("vochno"))
        End If

        If Len(Trim(mprevrec)) = 0 Then
        Else
            vochno.Text = mprevrec
            AddMode = Nothing
            InitReco()
        End If
    End Sub

    Private Sub cmdNext_Click(sender As System.Object, e As System.EventArgs) Handles cmdNext.Click
        TabControl1.SelectedTab = TabPage1

        Dim mnxtrec As String = ""

        ' "Next" is the smallest number above the current one in text order, with the same day
        ' limit and NULL handling as the previous-record search.
        mQuery = "select min(vochno) as vochno From glmast Where brancode=" & Val(brancode.Text) & " and  vochtype='" & SqlText(vochtype.Text) & "' and vochno>'" & SqlText(vochno.Text) & "' "

        If sReportLimitDays <> 0 Then
            Dim CurDt As DateTime = Now.AddDays(-sReportLimitDays)
            mQuery = mQuery & "and vochdate>='" & Format(CurDt, sDtQuery) & "' "
        End If

        '-----------FILTER RECORDS
        Dim gridDt As DataTable
        gridDt = getdata(dsnCompType, dsnCompStr, mQuery)
        If gridDt.Rows.Count <= 0 Then
        Else
            mnxtrec = IIf(IsDBNull(gridDt.Rows(0)("vochno")), "", gridDt.Rows(0)("vochno"))
        End If

        If Len(Trim(mnxtrec)) = 0 Then
        Else
            vochno.Text = mnxtrec
            AddMode = Nothing
            InitReco()
        End If
    End Sub

    Private Sub BAdd_Click(sender As System.Object, e As System.EventArgs) Handles BAdd.Click
        On Error Resume Next

        With DataGridView1
            ' The new row's first cell receives the current row count plus one. On Error Resume
            ' Next hides any failure from Rows.Add.
            .Rows.Add(Val(DataGridView1.Rows.Count.ToString()) + 1)
        End With

        On Error GoTo 0
        DataGridView1.Focus()
    End Sub

    Private Sub BDel_Click(sender As System.Object, e As System.EventArgs) Handles BDel.Click
        On Error Resume Next
        ' The placeholder new row cannot be removed, so it is left alone. Totals are recomputed
        ' after any removal.
        If DataGridView1.CurrentRow().IsNewRow <> True Then
            DataGridView1.Rows.Remove(DataGridView1.CurrentRow())
        End If
        On Error GoTo 0

        RefrTotal()
    End Sub

    ''' <summary>
    ''' Backslashes are doubled and single quotes doubled so the value can sit inside a
    ''' single-quoted MySQL literal. For example, it's becomes it''s, and a\b becomes a\\b.
    ''' </summary>
    Private Function SqlText(ByVal mValue As Object) As String
        Return Replace(Replace(CStr(mValue), "\", "\\"), "'", "''")
    End Function
End Class
