' Runs a voucher screen over the glmast header table and its gltran lines. AddMode and CurRec hold
' the screen's state as VariantType values: Empty (0) means off and Null (1) means on. AddMode
' marks browse (0) or add/edit (1), and CurRec marks whether a stored voucher is loaded. Load
' reads rights and branch and then calls InitReco, which looks up the voucher number; RefrForm
' then fills the header, grid and totals, and ActiForm sets which controls are usable, with
' ButtRefr setting the buttons. New, edit, branch switch and cancel change AddMode and CurRec,
' then rerun all or part of that chain.
Option Strict Off
Option Explicit On
Imports MySql.Data.MySqlClient
Partial Public Class NorriNo
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sees keys before the focused control does. Returning True marks the key as handled, so the
    ''' control never receives that Enter.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean

        ' WParam carries the virtual key code without modifiers, so Keys.Enter matches Enter with or
        ' without Shift. Enter moves focus like Tab on the listed control types, and all other keys
        ' go to the base handler.
        Dim ThisKeyCode As Keys = msg.WParam.ToInt32()
        Dim ActivControl As String
        Select Case ThisKeyCode
            Case Keys.Enter
                ' The name is the control's exact class, compared upper-cased. Subclasses of the
                ' listed controls therefore fall to the base handler, and the odd casing of labels
                ' such as "Checkbox" still matches.
                ActivControl = ActiveControl.GetType().Name.ToUpper()
                Select Case ActivControl
                    Case "NumericUpDown".ToUpper()
                        SendKeys.Send("{tab}")
                        Return True
                    Case "TextBox".ToUpper()
                        SendKeys.Send("{tab}")
                        Return True
                    Case "RadioButton".ToUpper()
                        SendKeys.Send("{tab}")
                        Return True
                    Case "DateTimePicker".ToUpper()
                        SendKeys.Send("{tab}")
                        Return True
                    Case "ComboBox".ToUpper()
                        SendKeys.Send("{tab}")
                        Return True
                    Case "Checkbox".ToUpper()
                        SendKeys.Send("{tab}")
                        Return True
                    Case "TabControl".ToUpper()
                        SendKeys.Send("{tab}")
                        Return True
                    ' This branch is empty, so Enter on a SplitContainer is neither turned into
                    ' Tab nor passed to the base; the function ends and returns its default False.
                    Case "Splitcontainer".ToUpper()
                    Case Else
                        Return MyBase.ProcessCmdKey(msg, keyData)
                End Select
            Case Else
                Return MyBase.ProcessCmdKey(msg, keyData)
        End Select

    End Function
    ''' <summary>
    ''' Recentres the form on its screen's working area after every resize. For example, a working
    ''' area 1920 wide at left 0 and a form 800 wide give x = 0 + CInt(960 - 400) = 560.
    ''' </summary>
    Private Sub NorriNo_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        Dim screenRectangle As Rectangle = Screen.FromControl(Me).WorkingArea
        Dim x As Integer = screenRectangle.Left + CInt((screenRectangle.Width / 2) - (Me.Width / 2))
        Dim y As Integer = screenRectangle.Top + CInt((screenRectangle.Height / 2) - (Me.Height / 2))
        Me.Top = y
        Me.Left = x
    End Sub

    Private Sub NorriNo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim FV As String = ""
        ' The version comes from the file named after this assembly in sComponentPath. If that
        ' file is absent, the title shows "Ver. " with nothing after it.
        Dim AN As String = Me.[GetType]().Assembly.GetName().Name
        AN = AN + ".dll"
        If IO.File.Exists(sComponentPath & "\" & AN) Then
            Dim AssemblyInformation As System.Diagnostics.FileVersionInfo
            AssemblyInformation = System.Diagnostics.FileVersionInfo.GetVersionInfo(sComponentPath & "\" & AN)
            FV = AssemblyInformation.FileVersion.ToString()
        End If
        Me.Text = sMenudesc & " @ " & sCompName & " (" & sUserId & ") " & "Ver. " & FV

        ' Each character of sAccess is one right: add, edit, delete, print. "1101" grants all but
        ' delete, and a string shorter than four characters makes the missing rights False.
        AlowAdd = (Mid$(sAccess, 1, 1) = "1")
        AlowEdt = (Mid$(sAccess, 2, 1) = "1")
        AlowDel = (Mid$(sAccess, 3, 1) = "1")
        AlowPrnt = (Mid$(sAccess, 4, 1) = "1")
        '** set to non-initialize mode
        ActiInit = VariantType.Empty
        ' Starting in browse (0) with no loaded record (0) makes InitReco take its lookup path and
        ' RefrForm reset the header.
        CurRec = VariantType.Empty
        '** RESET THE Add/EDIT MODE
        AddMode = VariantType.Empty
        cmdSwBranch.Visible = True
        cmdSwBranch.Text = sBranCode & " - " & sBranDesc
        brancode.Text = sBranCode
        vochtype.Text = sFormpara
        mCurrDate = Now
        KeyPreview = True
        '** set the current date
        vochdate.Value = Now
        ' Reads the branch's bankcode from adsetup. brancode.Text passes through Val, so it enters
        ' the SQL as a number.
        mCorrCode = getitem(dsnCompType, dsnCompStr, "select bankcode from adsetup where brancode=" & Val(brancode.Text) & " ")
        '** Grid Form Settings
        SetupGridView()
        '** Grid initialize and populate variables
        RefrRows()
        '** Initialize main record variables
        InitReco()
        TabControl1.SelectedTab = TabPage1
        linkvochno.Text = sLinkDoc
        ' With no linked document, the form stays empty. Otherwise the linked number is loaded as
        ' if typed, using the same browse-mode InitReco path.
        If Len(Trim(linkvochno.Text)) = 0 Then Exit Sub
        TabControl1.SelectedTab = TabPage1
        vochno.Text = linkvochno.Text
        AddMode = VariantType.Empty
        InitReco()
    End Sub


    Private Sub cmdSwBranch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSwBranch.Click
        ' Switching branch is refused while adding or editing, so unsaved entries are not mixed
        ' across branches.
        If AddMode > 0 Then Exit Sub
        Dim gsCode As String : gsCode = ""
        gsCode = HelpShow("brancode", Me.Name, brancode.Text, "brancode", Val(brancode.Text), "")
        ' A blank result from the lookup means nothing was picked, and the current branch stays.
        If Len(Trim(gsCode)) <= 0 Then Exit Sub
        brancode.Text = gsCode
        Dim mCode As Integer = Val(brancode.Text)
        Dim mName As String = getitem(dsnCompType, dsnCompStr, "select brandesc from adbranches where brancode=" & Val(brancode.Text) & "")
        cmdSwBranch.Text = mCode & " - " & mName

        ' vochno is left as it was, so InitReco looks for the same voucher number in the newly
        ' chosen branch.
        AddMode = VariantType.Empty
        CurRec = VariantType.Empty
        InitReco()
    End Sub

    Private Sub RefrRows()
        ' Clearing the number makes the next InitReco skip its lookup and leave CurRec at 0.
        vochno.Text = ""
    End Sub

    '** For the Master Screen
    Private Sub InitReco()
        '** Initialize main record variables
        If AddMode = VariantType.Empty Then
            CurRec = VariantType.Empty
            AddMode = VariantType.Empty
            '** rec cannot be empty for already existing records
            If Len(Trim(vochno.Text)) <= 0 Then
            Else
                mQuery = "select a.* "
                mQuery = mQuery & "from glmast a "
                mQuery = mQuery & "where "
                mQuery = mQuery & "a.brancode=" & Val(brancode.Text) & " "
                mQuery = mQuery & "and a.vochtype='" & MySqlHelper.EscapeString(Trim(vochtype.Text)) & "' and a.vochno='" & MySqlHelper.EscapeString(Trim(vochno.Text)) & "' "
                mQuery = mQuery & "order by a.brancode,a.vochtype,a.vochno "
                Dim sData As DataTable
                sData = getdata(dsnCompType, dsnCompStr, mQuery)
                ' Any matching header row marks the voucher as loaded, which lets RefrForm read
                ' its fields and ButtRefr enable edit, cancel, print and copy.
                If sData.Rows.Count >= 1 Then CurRec = VariantType.Null
            End If
        End If
        ' The order matters: RefrForm loads the isCancel and islocked state that ActiForm and
        ' ButtRefr then read.
        RefrForm()
        ActiForm()
    End Sub

    Private Sub RefrForm()
        Dim sData As DataTable
        ' And binds tighter than Or, so this runs in browse mode or for a new voucher (AddMode 1,
        ' CurRec 0). In edit mode (AddMode 1, CurRec 1) it skips the reset and keeps the values on
        ' screen.
        If AddMode = VariantType.Empty Or AddMode = VariantType.Null And CurRec = VariantType.Empty Then
            Me.isCancel.Visible = False
            Me.islocked.Visible = False
            mErrMessage = ""
            Me.DiffAmnt.Text = 0
            Me.Tdramount.Text = 0
            Me.Tcramount.Text = 0
            Me.docname.Text = ""
            ' A new voucher shows "**NEW**" and today's date. In browse mode with no record, the
            ' typed number stays, but totals and flags are cleared.
            If CurRec <= 0 Then
                If AddMode = VariantType.Null Then
                    vochno.Text = "**NEW**"
                    vochdate.Value = Now()
                End If
            Else
                If Len(Trim(vochno.Text)) > 0 Then
                    ' InitPosting runs before the header is read.
                    Call InitPosting()
                    mQuery = "select a.* "
                    mQuery = mQuery & "from glmast a "
                    mQuery = mQuery & "where a.brancode=" & Val(brancode.Text) & " "
                    mQuery = mQuery & "and a.vochtype='" & MySqlHelper.EscapeString(Trim(vochtype.Text)) & "' and a.vochno='" & MySqlHelper.EscapeString(Trim(vochno.Text)) & "' "
                    mQuery = mQuery & "order by a.brancode,a.vochtype,a.vochno "
                    sData = getdata(dsnCompType, dsnCompStr, mQuery)
                    If sData.Rows.Count >= 1 Then
                        ' A flag that is null or zero or less hides the marker, and any positive
                        ' value shows it. ButtRefr later reads these visible states.
                        If IsDBNull(sData.Rows(0)!isCancel) Then Me.isCancel.Visible = False Else If sData.Rows(0)!isCancel <= 0 Then Me.isCancel.Visible = False Else Me.isCancel.Visible = True
                        If IsDBNull(sData.Rows(0)!islocked) Then Me.islocked.Visible = False Else If sData.Rows(0)!islocked <= 0 Then Me.islocked.Visible = False Else Me.islocked.Visible = True
                        entruser.Text = IIf(IsDBNull(sData.Rows(0)!entruser) = True, "", sData.Rows(0)!entruser)
                        entrdttm.Text = IIf(IsDBNull(sData.Rows(0)!entrdttm) = True, "", sData.Rows(0)!entrdttm)
                        updtuser.Text = IIf(IsDBNull(sData.Rows(0)!updtuser) = True, "", sData.Rows(0)!updtuser)
                        updtdttm.Text = IIf(IsDBNull(sData.Rows(0)!updtdttm) = True, "", sData.Rows(0)!updtdttm)
                        cancuser.Text = IIf(IsDBNull(sData.Rows(0)!cancuser) = True, "", sData.Rows(0)!cancuser)
                        cancdttm.Text = IIf(IsDBNull(sData.Rows(0)!cancdttm) = True, "", sData.Rows(0)!cancdttm)
                        vochdate.Value = sData.Rows(0)!vochdate
                        If IsDBNull(sData.Rows(0)!docname) Then Me.docname.Text = "" Else If Len(Trim(sData.Rows(0)!docname)) <= 0 Then Me.docname.Text = "" Else Me.docname.Text = Trim(sData.Rows(0)!docname)
                    End If
                End If
            End If
        End If
        ' The grid and totals are refreshed in every state, including edit mode, where the header
        ' reset was skipped.
        PopDataGridView()
        RefrTotal()
    End Sub

    Private Sub ActiForm()
        TabControl1.SelectedTab = TabPage1
        ' Only runs for a loaded, not yet locked voucher in browse mode when a posting date is
        ' set. The date is compared as eight-digit yyyyMMdd text, which sorts the same as the date
        ' itself.
        If AddMode <= 0 And islocked.Visible = False And CurRec > 0 And Len(Trim(sPostDate)) > 0 Then
            ' A voucher dated on or before sPostDate is shown as locked. This must happen before
            ' ButtRefr, which disables edit and cancel for locked vouchers.
            If Format(vochdate.Value, "yyyyMMdd") <= sPostDate Then islocked.Visible = True Else islocked.Visible = False
        End If
        '** allow editing of date combo
        If AddMode >= 1 And sEdtdateAlow >= 1 Then
            vochdate.Enabled = True
        Else
            vochdate.Enabled = False
        End If
        ' In browse mode the grid is read-only and cannot grow, so lines can change only in add or
        ' edit mode.
        DataGridView1.ReadOnly = IIf(AddMode < 1, True, False)
        ShowRemarks.Visible = False
        '** Add Button
        BAdd.Enabled = IIf(AddMode >= 1, True, False)
        BDel.Enabled = IIf(AddMode >= 1, True, False)
        ' Attachment controls appear only when sdocs_attachments allows them. Picking and clearing
        ' a file work only while adding or editing, and viewing works only while browsing.
        If sdocs_attachments >= 1 Then ' Attachment Documents are allowed then
            txtdocname.Visible = True
            docname.Visible = True
            PickFile.Visible = True
            cmdClear.Visible = True
            cmdView.Visible = True
            docname.ReadOnly = True
            PickFile.Enabled = IIf(AddMode >= 1, True, False)
            cmdClear.Enabled = IIf(AddMode >= 1, True, False)
            cmdView.Enabled = IIf(AddMode <= 0, True, False)
        Else
            txtdocname.Visible = False
            docname.Visible = False
            PickFile.Visible = False
            cmdClear.Visible = False
            cmdView.Visible = False
        End If
        If AddMode > 0 Then
            Me.DataGridView1.AllowUserToAddRows = True
        Else
            Me.DataGridView1.AllowUserToAddRows = False
        End If
        ButtRefr()
        ' The grey panel marks browse mode. In add or edit mode, focus moves to the date when the
        ' date can be changed.
        If AddMode = VariantType.Empty Then
            Panel1.BackColor = Color.LightGray
        Else
            Panel1.BackColor = Color.Transparent
            If vochdate.Enabled = True Then vochdate.Focus()
        End If
    End Sub

    Private Sub ButtRefr()
        ' Every button starts disabled except exit, and then only those allowed in the current
        ' state are turned on.
        Me.cmdNew.Enabled = False
        cmdEdt.Enabled = False
        cmdDel.Enabled = False
        cmdSav.Enabled = False
        cmdRev.Enabled = False
        cmdExt.Enabled = True
        cmdPrvw.Enabled = False
        cmdPrev.Enabled = False
        cmdNext.Enabled = False
        Me.cmdCopy.Enabled = False
        cmdSwBranch.Enabled = False
        If AddMode = VariantType.Empty Then
            cmdSwBranch.Enabled = True
            cmdNew.Enabled = AlowAdd
            ' Edit and cancel need the right, a loaded voucher, and a voucher that is neither
            ' cancelled nor locked. Print does not need it to be unlocked, and copy needs only a
            ' loaded voucher.
            cmdEdt.Enabled = (AlowEdt And CurRec > 0 And Me.isCancel.Visible = False And Me.islocked.Visible = False)
            cmdDel.Enabled = (AlowDel And CurRec > 0 And Me.isCancel.Visible = False And Me.islocked.Visible = False)
            cmdPrvw.Enabled = (AlowPrnt And CurRec > 0 And Me.isCancel.Visible = False)
            Me.cmdCopy.Enabled = (CurRec > 0)
            cmdSav.Enabled = False
            cmdRev.Enabled = False
            cmdExt.Enabled = True
            cmdPrev.Enabled = True
            cmdNext.Enabled = True
        Else
            cmdSav.Enabled = True
            cmdRev.Enabled = True
        End If
    End Sub


    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNew.Click
        TabControl1.SelectedTab = TabPage1
        ' A new voucher starts only from browse mode, and a click in add or edit mode does
        ' nothing.
        If AddMode = VariantType.Empty Then
            '** set to add mode
            AddMode = VariantType.Null
            ' CurRec 0 with AddMode 1 makes RefrForm reset the header and show "**NEW**".
            CurRec = VariantType.Empty
            InitReco()
        Else

        End If
    End Sub

    Private Sub cmdEdt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdt.Click
        TabControl1.SelectedTab = TabPage1
        ' Editing reuses AddMode 1 but keeps CurRec at 1. That is how RefrForm tells an edit apart
        ' from a new voucher.
        If AddMode = VariantType.Empty Then
            '** set to edit mode
            AddMode = VariantType.Null
        End If
        ' InitReco is skipped, so the loaded header stays on screen and only the controls are
        ' unlocked.
        ActiForm()
    End Sub

    Private Sub cmdDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDel.Click
        ' The period check runs before anything else. A rejected date adds to misErrors and stops
        ' the cancel. misErrors starts clear, so an earlier refusal does not block this one.
        misErrors = VariantType.Empty
        Dim bResult As Boolean = ChckPerd(vochdate.Value)
        If bResult = False Then
            MsgBox("Invalid Date", MsgBoxStyle.OkOnly, "WARNING")
            misErrors = misErrors + 1
        End If
        If misErrors > 0 Then Exit Sub
        TabControl1.SelectedTab = TabPage1
        If AddMode = VariantType.Empty Then
            Dim pResult = Format(vochdate.Value, "yyyyMMdd")
            Dim postedDt As String : postedDt = ""
            ' Takes the latest posting date in adposting. If it is empty, there is no
            ' posted-period limit.
            postedDt = getitem(dsnCompType, dsnCompStr, "select max(postdate) as postdate from adposting ")
            If IsDBNull(postedDt) Then
            Else
                If Len(Trim(postedDt)) <= 0 Then
                Else
                    ' Text comparison of yyyyMMdd values: cancelling is allowed only when the
                    ' voucher date is strictly later than the last posting date. A voucher dated
                    ' on that day is refused.
                    If pResult > Trim(postedDt) Then
                    Else
                        MsgBox("Cannot delete transactions in Posted Period", MsgBoxStyle.OkOnly, "WARNING")
                        misErrors = misErrors + 1
                    End If
                End If
            End If
            If misErrors > 0 Then Exit Sub
            ' Answering No leaves the voucher and the form unchanged.
            Dim retval1 As Object = MsgBox("Are You Sure, Delete this document ?", MsgBoxStyle.YesNo, "Question")
            If retval1 = MsgBoxResult.Yes Then
                misErrors = VariantType.Empty
                mErrMessage = ""
                ' Cancellation is a flag update, not a row delete. The glmast header is stamped
                ' with the user and a minute-precision time and the gltran lines are flagged, in
                ' one exec_sql call, so both updates are made or neither. An error jumps to
                ' ErrorSave, shows the message and leaves the form as it is.
                mQuery = "Update glmast set "
                mQuery = mQuery & "iscancel=1,"
                mQuery = mQuery & "cancuser='" & MySqlHelper.EscapeString(sUserId) & "',"
                mQuery = mQuery & "cancdttm='" & Format(Now, "yyyy-MM-dd HH:mm") & "' "
                mQuery = mQuery & "Where brancode=" & Val(brancode.Text) & " and  vochtype='" & MySqlHelper.EscapeString(vochtype.Text) & "' and vochno='" & MySqlHelper.EscapeString(vochno.Text) & "'; "
                mQuery = mQuery & "update gltran set iscancel=1 "
                mQuery = mQuery & "Where brancode=" & Val(brancode.Text) & " and  vochtype='" & MySqlHelper.EscapeString(vochtype.Text) & "' and vochno='" & MySqlHelper.EscapeString(vochno.Text) & "' "
                ' exec_sql returns error text, and an empty result is treated as success.
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                If Len(Trim(mErrMessage)) > 0 Then GoTo ErrorSave
ErrorSave:
                If Len(Trim(mErrMessage)) > 0 Then
                    misErrors = misErrors + 1
                    txtMessage.Text = mErrMessage
                    MsgBox("Cancellation Failed ...... " & Trim(mErrMessage), MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
                MsgBox("Document Cancelled Seccessfully!", MsgBoxStyle.OkOnly)
                ' Clearing the number before InitReco makes the lookup find nothing, so the form
                ' returns to an empty browse state.
                vochno.Text = ""
                '** set to non-initialize mode
                AddMode = VariantType.Empty
                '** RESET THE Add/EDIT MODE
                CurRec = VariantType.Empty
                InitReco()

            End If
        End If
    End Sub

End Class
