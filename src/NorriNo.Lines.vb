' Handles the line grid of the NorriNo form and the buttons around it. When a grid cell changes,
' Datagridupdate1 optionally fills the cell from a lookup or date picker, checks the code in that
' cell against the company database, and writes any message to txtMessage through mErrMessage. It
' then calls RefrTotal to re-add the dramount and cramount columns. AddMode is the shared gate:
' cmdFind sets it to 0 before InitReco, cmdCopy sets it to 1 before ActiForm, and grid editing and
' cmdClear run only at 1 or above. mRemarksRow carries the row from the H_remarks column to
' Button1, and the document buttons copy, name and open an attached file.
Imports MySql.Data.MySqlClient
Partial Public Class NorriNo
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Handles the current cell of DataGridView1 in two stages. With MIs_HelpKey set, it first
    ''' fills the cell from a lookup. It then checks the cell by its column name, either validating
    ''' a code or, for an H_ column, running a lookup or editor for a neighbouring cell.
    ''' </summary>
    Private Sub Datagridupdate1(ByVal M_RowIndex As Double, ByVal MIs_HelpKey As Boolean, ByVal MIsEdit As Boolean)
        ' Grid work happens only in add mode (AddMode 1 or more, as set by cmdCopy) and while the
        ' grid is editable. Otherwise the call does nothing, and the totals are not refreshed
        ' either.
        If AddMode >= 1 And DataGridView1.ReadOnly = False Then
            If DataGridView1.RowCount <= 0 Then Exit Sub
            ' Both the status text and mErrMessage start as a single space, so a line that passes
            ' every check leaves a blank message.
            txtMessage.Text = " "
            mErrMessage = " "
            With DataGridView1
                ' The help key only fills a value. The validation chain below still runs on the
                ' same column, so an acctcode or projcode picked here is checked straight away.
                If MIs_HelpKey = True Then
                    'acctcode
                    If UCase(DataGridView1.Columns(DataGridView1.CurrentCell.ColumnIndex).Name) = UCase("acctcode") Then
                        ' The lookup's return value replaces the cell, with the branch taken from
                        ' brancode.Text as an integer (Val of blank text gives 0).
                        DataGridView1.CurrentRow.Cells("acctcode").Value = HelpShow("acctcode", Me.Name, "", "acctcode", CInt(Val(brancode.Text)), "")
                        'refdate
                    ElseIf UCase(DataGridView1.Columns(DataGridView1.CurrentCell.ColumnIndex).Name) = UCase("refdate") Then
                        ' The flag is cleared before the dialog opens, so REFDATE changes only
                        ' when a date was picked in this dialog.
                        SelectPickDate = False
                        Dim aForm As New ADPickDate
                        With aForm
                            .ShowDialog()
                        End With
                        ' The picked date is stored as eight digits with no separators: year, then
                        ' two-digit month, then two-digit day.
                        If SelectPickDate = True Then DataGridView1.CurrentRow.Cells("REFDATE").Value = Format(CDate(sPickDate), "yyyyMMdd")
                        'projcode
                    ElseIf UCase(DataGridView1.Columns(DataGridView1.CurrentCell.ColumnIndex).Name) = UCase("projcode") Then
                        DataGridView1.CurrentRow.Cells("projcode").Value = HelpShow("projcode", Me.Name, "", "projcode", CInt(Val(brancode.Text)), "")
                        'locacode
                    ElseIf UCase(DataGridView1.Columns(DataGridView1.CurrentCell.ColumnIndex).Name) = UCase("locacode") Then
                        DataGridView1.CurrentRow.Cells("locacode").Value = HelpShow("locacode", Me.Name, "", "locacode", CInt(Val(brancode.Text)), "")
                        'itemcode
                    ElseIf UCase(DataGridView1.Columns(DataGridView1.CurrentCell.ColumnIndex).Name) = UCase("itemcode") Then
                        DataGridView1.CurrentRow.Cells("itemcode").Value = HelpShow("itemcode", Me.Name, "", "itemcode", CInt(Val(brancode.Text)), "")
                        'refitemcode
                    ElseIf UCase(DataGridView1.Columns(DataGridView1.CurrentCell.ColumnIndex).Name) = UCase("refitemcode") Then
                        DataGridView1.CurrentRow.Cells("refitemcode").Value = HelpShow("refitemcode", Me.Name, "", "refitemcode", CInt(Val(brancode.Text)), "")
                        'Pkngunit
                    ElseIf UCase(DataGridView1.Columns(DataGridView1.CurrentCell.ColumnIndex).Name) = UCase("Pkngunit") Then
                        ' Unlike the other columns, the pkngunit cell gets the result of a
                        ' unitcode lookup, with unitdesc passed as the field argument.
                        DataGridView1.CurrentRow.Cells("pkngunit").Value = HelpShow("unitcode", Me.Name, "", "unitdesc", CInt(Val(brancode.Text)), "")
                        'Pctrcode
                    ElseIf UCase(DataGridView1.Columns(DataGridView1.CurrentCell.ColumnIndex).Name) = UCase("PCTRCODE") Then
                        DataGridView1.CurrentRow.Cells("PCTRCODE").Value = HelpShow("PCTRCODE", Me.Name, "", "PCTRCODE", CInt(Val(brancode.Text)), "")
                    End If
                    With DataGridView1
                        .Focus()
                    End With
                End If

                ' Only one branch runs per call, chosen by the current column's name compared
                ' case-insensitively.
                If UCase(DataGridView1.Columns(DataGridView1.CurrentCell.ColumnIndex).Name) = UCase("acctcode") Then
                    mQuery = "Select * from glaccts "
                    mQuery = mQuery + "where (iscancel is null or iscancel<=0) "
                    mQuery = mQuery + "and (inactive is null or inactive<=0) "
                    ' Single quotes in the typed code are doubled so the code stays inside the
                    ' quoted SQL literal; for example, A'1 becomes A''1.
                    mQuery = mQuery + "and brancode=" & Val(brancode.Text) & " and acctcode='" & Replace("" & DataGridView1.CurrentRow.Cells("acctcode").Value, "'", "''") & "' "
                    Dim dttable As DataTable = getdata(dsnCompType, dsnCompStr, mQuery)
                    mErrMessage = " "

                    ' A blank cell that matches no account raises no message, so clearing a code
                    ' is accepted. Any non-blank unmatched code is flagged.
                    If dttable.Rows.Count <= 0 Then
                        If Len(Trim("" & DataGridView1.CurrentRow.Cells("acctcode").Value)) > 0 Then
                            mErrMessage = "Invalid Code, please enter a valid one!"
                            Beep()
                        End If
                    Else
                        If IsDBNull(dttable.Rows(0)("acctcode")) Then
                            If Len(Trim("" & DataGridView1.CurrentRow.Cells("acctcode").Value)) > 0 Then
                                mErrMessage = "Invalid Code, please enter a valid one!"
                                Beep()
                            End If
                        Else
                            ' The account description is copied into the row, with a null
                            ' description shown as an empty string.
                            DataGridView1.CurrentRow.Cells("acctdesc").Value = IIf(IsDBNull(dttable.Rows(0)("acctdesc")), "", dttable.Rows(0)("acctdesc"))
                            ' An account whose ctrldetl is 1 or less is rejected with the
                            ' control-account message, even though its description has already
                            ' been filled in.
                            If Val(dttable.Rows(0)("ctrldetl")) <= 1 Then
                                mErrMessage = "Entry is not allowed in Control Account!"
                                Beep()
                            End If
                        End If

                    End If


                ElseIf UCase(DataGridView1.Columns(DataGridView1.CurrentCell.ColumnIndex).Name) = UCase("H_acctcode") Then

                    ' The lookup result goes into the acctcode cell of the same row and is
                    ' validated exactly as in the acctcode branch above.
                    DataGridView1.CurrentRow.Cells("acctcode").Value = HelpShow("acctcode", Me.Name, "", "acctcode", CInt(Val(brancode.Text)), "")


                    mQuery = "Select * from glaccts "
                    mQuery = mQuery + "where (iscancel is null or iscancel<=0) "
                    mQuery = mQuery + "and (inactive is null or inactive<=0) "
                    mQuery = mQuery + "and brancode=" & Val(brancode.Text) & " and acctcode='" & Replace("" & DataGridView1.CurrentRow.Cells("acctcode").Value, "'", "''") & "' "
                    Dim dttable As DataTable = getdata(dsnCompType, dsnCompStr, mQuery)
                    mErrMessage = " "

                    If dttable.Rows.Count <= 0 Then
                        If Len(Trim("" & DataGridView1.CurrentRow.Cells("acctcode").Value)) > 0 Then
                            mErrMessage = "Invalid Code, please enter a valid one!"
                            Beep()
                        End If
                    Else
                        If IsDBNull(dttable.Rows(0)("acctcode")) Then
                            If Len(Trim("" & DataGridView1.CurrentRow.Cells("acctcode").Value)) > 0 Then
                                mErrMessage = "Invalid Code, please enter a valid one!"
                                Beep()
                            End If
                        Else
                            DataGridView1.CurrentRow.Cells("acctdesc").Value = IIf(IsDBNull(dttable.Rows(0)("acctdesc")), "", dttable.Rows(0)("acctdesc"))
                            If Val(dttable.Rows(0)("ctrldetl")) <= 1 Then
                                mErrMessage = "Entry is not allowed in Control Account!"
                                Beep()
                            End If
                        End If

                    End If

                ElseIf UCase(DataGridView1.Columns(DataGridView1.CurrentCell.ColumnIndex).Name) = UCase("projcode") Then

                    mQuery = "Select * from glprojects "
                    ' The project code is compared as a number, so a blank or non-numeric cell is
                    ' queried as projcode=0. The later length check keeps a blank cell free of any
                    ' message.
                    mQuery = mQuery + "where (iscancel is null or iscancel<=0) " & _
                        "and projcode=" & Val(DataGridView1.CurrentRow.Cells("projcode").Value) & " "

                    Dim dttable As DataTable = getdata(dsnCompType, dsnCompStr, mQuery)
                    mErrMessage = " "

                    If dttable.Rows.Count <= 0 Then
                        If Len(Trim("" & DataGridView1.CurrentRow.Cells("projcode").Value)) > 0 Then
                            mErrMessage = "Invalid Code, please enter a valid one!"
                            Beep()
                        End If
                    Else
                        If IsDBNull(dttable.Rows(0)("projcode")) Then
                            If Len(Trim("" & DataGridView1.CurrentRow.Cells("projcode").Value)) > 0 Then
                                mErrMessage = "Invalid Code, please enter a valid one!"
                                Beep()
                            End If
                        Else
                            DataGridView1.CurrentRow.Cells("projdesc").Value = IIf(IsDBNull(dttable.Rows(0)("projdesc")), "", dttable.Rows(0)("projdesc"))
                        End If

                    End If


                ElseIf UCase(DataGridView1.Columns(DataGridView1.CurrentCell.ColumnIndex).Name) = UCase("H_projcode") Then

                    ' The chosen code is validated the same way as a typed projcode, filling
                    ' projdesc on a match.
                    DataGridView1.CurrentRow.Cells("projcode").Value = HelpShow("projcode", Me.Name, "", "projcode", CInt(Val(brancode.Text)), "")


                    mQuery = "Select * from glprojects "
                    mQuery = mQuery + "where (iscancel is null or iscancel<=0) " & _
                        "and projcode=" & Val(DataGridView1.CurrentRow.Cells("projcode").Value) & " "

                    Dim dttable As DataTable = getdata(dsnCompType, dsnCompStr, mQuery)
                    mErrMessage = " "

                    If dttable.Rows.Count <= 0 Then
                        If Len(Trim("" & DataGridView1.CurrentRow.Cells("projcode").Value)) > 0 Then
                            mErrMessage = "Invalid Code, please enter a valid one!"
                            Beep()
                        End If
                    Else
                        If IsDBNull(dttable.Rows(0)("projcode")) Then
                            If Len(Trim("" & DataGridView1.CurrentRow.Cells("projcode").Value)) > 0 Then
                                mErrMessage = "Invalid Code, please enter a valid one!"
                                Beep()
                            End If
                        Else
                            DataGridView1.CurrentRow.Cells("projdesc").Value = IIf(IsDBNull(dttable.Rows(0)("projdesc")), "", dttable.Rows(0)("projdesc"))
                        End If

                    End If


                ElseIf UCase(DataGridView1.Columns(DataGridView1.CurrentCell.ColumnIndex).Name) = UCase("H_refno") Then

                    ' The row's account code filters the invoices by customer, in this branch.
                    DataGridView1.CurrentRow.Cells("refno").Value = HelpShow("SALES_REFNO", Me.Name, "" & DataGridView1.CurrentRow.Cells("acctcode").Value, "RefNo", CInt(Val(brancode.Text)), "")

                ElseIf UCase(DataGridView1.Columns(DataGridView1.CurrentCell.ColumnIndex).Name) = UCase("H_refdate") Then
                    SelectPickDate = False
                    Dim aForm As New ADPickDate
                    With aForm
                        .ShowDialog()
                    End With
                    If SelectPickDate = True Then DataGridView1.CurrentRow.Cells("REFDATE").Value = Format(CDate(sPickDate), "yyyyMMdd")

                ElseIf UCase(DataGridView1.Columns(DataGridView1.CurrentCell.ColumnIndex).Name) = UCase("H_remarks") Then
                    ' The remarks panel edits a copy of the cell. Button1 writes it back to
                    ' the row it was opened on.
                    mRemarksRow = DataGridView1.CurrentRow
                    remarks.Text = "" & DataGridView1.CurrentRow.Cells("remarks").Value
                    ShowRemarks.Visible = True
                    remarks.Focus()

                End If
            End With

            ' The status strip shows the line check's message, or a blank when the line is valid.
            txtMessage.Text = mErrMessage
            ' Totals are recomputed after every handled cell, whether or not the check passed.
            Call RefrTotal()
        End If

    End Sub

    ''' <summary>
    ''' Re-adds the dramount and cramount cells of every grid row and shows both sums and their
    ''' difference, each formatted to two decimals with thousands separators.
    ''' </summary>
    Private Sub RefrTotal()
        ' Under Resume Next, a cell that fails to convert just skips that statement, and the
        ' remaining rows are still added.
        On Error Resume Next
        DiffAmnt.Text = 0
        Tdramount.Text = 0
        Tcramount.Text = 0
        For Curd As Integer = 0 To DataGridView1.Rows.Count - 1
            If IsDBNull(DataGridView1.Rows(Curd).Cells("dramount").Value) Then
            Else
                ' Commas are stripped before Val because Val stops at the first comma; "1,250.50"
                ' would otherwise count as 1 instead of 1250.5.
                Tdramount.Text = Val(Tdramount.Text) + Val(Replace(DataGridView1.Rows(Curd).Cells("dramount").Value, ",", ""))
            End If
            If IsDBNull(DataGridView1.Rows(Curd).Cells("cramount").Value) Then
            Else
                Tcramount.Text = Val(Tcramount.Text) + Val(Replace(DataGridView1.Rows(Curd).Cells("cramount").Value, ",", ""))
            End If
        Next
        ' The difference is taken while the totals are still plain numbers. For example, 1500
        ' minus 1200 gives 300, and only afterwards do the three boxes become "1,500.00",
        ' "1,200.00" and "300.00".
        DiffAmnt.Text = Val(Tdramount.Text) - Val(Tcramount.Text)
        Tdramount.Text = Format(Val(Tdramount.Text), "#,##0.00")
        Tcramount.Text = Format(Val(Tcramount.Text), "#,##0.00")
        DiffAmnt.Text = Format(Val(DiffAmnt.Text), "#,##0.00")
        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' Closes the remarks panel and stores its trimmed text on mRemarksRow. This relies on the
    ''' H_remarks branch having set that row first, so the text returns to the row it came from even
    ''' if the current row has moved.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        ShowRemarks.Visible = False
        mRemarksRow.Cells("REMARKS").Value = Trim(remarks.Text)
        DataGridView1.Focus()

    End Sub

    Private Sub cmdPrvw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrvw.Click
        Call RefrPrnt(1)
    End Sub

    ''' <summary>
    ''' Lets the user pick a vochno of the current vochtype and branch, then reloads the form for
    ''' it.
    ''' </summary>
    Private Sub cmdFind_Click_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFind.Click
        TabControl1.SelectedTab = TabPage1
        Dim StrFind As String = ""
        StrFind = HelpShow("vochno", Me.Name, vochtype.Text, "vochno", CInt(Val(brancode.Text)), "")
        ' An empty pick cancels, leaving vochno and AddMode as they were.
        If Len(Trim(StrFind)) = 0 Then Exit Sub
        vochno.Text = StrFind
        ' VariantType.Empty is 0, so the form leaves add mode before InitReco runs, and grid edits
        ' and cmdClear stop working.
        AddMode = VariantType.Empty
        Call InitReco()

    End Sub

    ''' <summary>
    ''' Renders the current record to HTML and shows it modally in ShowHTMLRpt, passing branch,
    ''' vochtype and vochno along with it.
    ''' </summary>
    Private Sub RefrPrnt(ByVal destout As Integer)
        TabControl1.SelectedTab = TabPage1
        Me.Cursor = Cursors.Default

        Dim HTMLFILE = ConvertToHtmlFile()
        Me.Cursor = Cursors.Default

        Dim aForm As New ShowHTMLRpt
        With aForm
            .brancode.Text = brancode.Text
            .doctype.Text = vochtype.Text
            .docno.Text = vochno.Text
            ' The HTML is passed as a string, so no file has to exist for the viewer to show it.
            .WebBrowser1.DocumentText = HTMLFILE
            .ShowDialog()
        End With

    End Sub


    Private Sub cmdext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExt.Click
        Me.Close()
    End Sub

    Private Sub PickFile_Click(sender As Object, e As EventArgs) Handles PickFile.Click
        ' mSaveDoc is set before the dialog opens, so it stays True even if the user cancels.
        mSaveDoc = True

        Dim FromFileFullPath As String = ""
        Dim ToFilename As String = ""

        ' Errors are ignored only while the dialog is set up and shown.
        On Error Resume Next
        FromFileFullPath = ""
        Dim OpenFile As New OpenFileDialog

        OpenFile.InitialDirectory = Trim(FromFileFullPath)
        OpenFile.CheckFileExists = False
        OpenFile.CheckPathExists = True

        If OpenFile.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            FromFileFullPath = OpenFile.FileName
            ' From here, errors in creating the folder or copying the file are raised instead of
            ' being skipped.
            On Error GoTo 0
            ToFilename = ""
            If Len(Trim(FromFileFullPath)) = 0 Then Exit Sub
            ' Files are kept in a documents folder under sStartupPath, which is created on first
            ' use.
            If Not My.Computer.FileSystem.DirectoryExists(sStartupPath & "\documents") Then My.Computer.FileSystem.CreateDirectory(sStartupPath & "\documents")
            ' This walks back to the last backslash or slash to keep only the file name. For
            ' example, "C:\docs\inv.pdf" and "/tmp/docs/inv.pdf" give "inv.pdf".
            For ix As Integer = Len(FromFileFullPath) To 1 Step -1
                If Mid(FromFileFullPath, ix, 1) = "\" Or Mid(FromFileFullPath, ix, 1) = "/" Then Exit For
                ToFilename = Mid(FromFileFullPath, ix, 1) & ToFilename
            Next ix
            docname.Text = ToFilename
            ' The copy keeps only the bare file name, so a later file with the same name
            ' overwrites the earlier one.
            My.Computer.FileSystem.CopyFile(FromFileFullPath, sStartupPath & "\documents\" & ToFilename, overwrite:=True)

            docname.Text = ToFilename
        End If


    End Sub

    Private Sub cmdView_Click(sender As Object, e As EventArgs) Handles cmdView.Click
        If Len(Trim(docname.Text)) = 0 Then Exit Sub
        ' The viewed name prefixes the document with branch, vochtype and vochno; for example, 1,
        ' JV, 15 and inv.pdf give "1_JV_15_inv.pdf", which is appended to MWeb_URL_Docs.
        Dim tmpFileName As String = Trim(brancode.Text) & "_" & Trim(vochtype.Text) & "_" & Trim(vochno.Text) & "_" & Trim(docname.Text)
        Dim tmpFileFullPath As String = MWeb_URL_Docs & tmpFileName
        ' Process.Start hands the path to the shell, which opens it with whatever handler is
        ' registered for it. Mono's shell start of a web address never reaches xdg-open, so there
        ' xdg-open is called by name.
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            System.Diagnostics.Process.Start("xdg-open", ControlChars.Quote & tmpFileFullPath & ControlChars.Quote)
        Else
            System.Diagnostics.Process.Start(tmpFileFullPath)
        End If
    End Sub

    Private Sub cmdClear_Click(sender As Object, e As EventArgs) Handles cmdClear.Click
        ' Only in add mode; this blanks the document name but leaves any copied file in place.
        If AddMode < 1 Then Exit Sub
        docname.Text = ""
    End Sub

    Private Sub cmdCopy_Click(sender As Object, e As EventArgs) Handles cmdCopy.Click
        TabControl1.SelectedTab = TabPage1
        ' Only a record being viewed (AddMode 0) is turned into a new one. It gets the "**NEW**"
        ' number, CurRec 0 and the current date, and the other fields are not touched here.
        If AddMode = VariantType.Empty Then
            vochno.Text = "**NEW**"
            CurRec = VariantType.Empty
            vochdate.Value = Now
            ' VariantType.Null is 1, which satisfies the AddMode 1-or-more checks in the grid
            ' handler and cmdClear.
            AddMode = VariantType.Null
        End If
        ' ActiForm runs even when the form was already in add mode, in which case none of the
        ' fields above change.
        Call ActiForm()
    End Sub


End Class
