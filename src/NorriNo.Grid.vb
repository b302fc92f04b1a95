' Builds and fills the voucher-line grid and routes the grid's user events to the form's shared
' update and total routines. SetupGridView defines fifteen columns in a fixed order, and
' PopDataGridView rebuilds them on every load before adding one positional row per stored line of
' the voucher named by brancode, vochtype and vochno. Clicks, finished edits and F2 are passed to
' Datagridupdate1 only while AddMode is 1 or more. A deleted row triggers RefrTotal. Column order
' is shared state: the row arrays in PopDataGridView must list values in the same order as the
' Columns.Add calls.
Partial Public Class NorriNo
    Inherits System.Windows.Forms.Form

#Region "DataGridView1 Setup"
    Private Sub SetupGridView()

        ' Line number column; it is read-only because PopDataGridView fills it with a running
        ' count, not the stored tranno.
        Dim ColumnTranno As New DataGridViewTextBoxColumn
        With ColumnTranno
            .HeaderText = "#."
            .Name = "tranno"
            .DataPropertyName = "tranno"
            .Width = 35
            .ValueType = GetType(Double)
            .ReadOnly = True
            .Frozen = False
            .Resizable = DataGridViewTriState.[True]
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        End With


        Dim ColumnAcctcode As New DataGridViewTextBoxColumn
        With ColumnAcctcode
            .HeaderText = "Code"
            .Name = "acctcode"
            .DataPropertyName = "acctcode"
            .ValueType = GetType(String)
            .Width = 75
            .ReadOnly = False
            .Frozen = False
            .Resizable = DataGridViewTriState.[True]
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        End With

        ' Each ">" button column sits right after the text column it serves; it holds no data and
        ' gets an empty string in every loaded row.
        Dim ColumnButtonAcctcode As New DataGridViewButtonColumn
        With ColumnButtonAcctcode
            .HeaderText = ">"
            .Name = "h_acctcode"
            ' Rows are added by value rather than bound, so DataPropertyName is not used for
            ' loading; PopDataGridView relies on column position, and other code can use Name.
            .DataPropertyName = "h_acctcode"
            .Text = ">"
            .Width = 20
            .ReadOnly = True
            .Frozen = False
            .Resizable = DataGridViewTriState.[True]
            .ValueType = GetType(String)	' "System.String"
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        End With

        Dim ColumnAcctdesc As New DataGridViewTextBoxColumn
        With ColumnAcctdesc
            .HeaderText = "Description"
            .Name = "acctdesc"
            .DataPropertyName = "acctdesc"

            .ValueType = GetType(String)	' "System.String"
            .Width = 200
            .ReadOnly = True
            .Frozen = False
            .Resizable = DataGridViewTriState.[True]
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .DefaultCellStyle.BackColor = Color.WhiteSmoke
        End With

        Dim ColumnRefno As New DataGridViewTextBoxColumn
        With ColumnRefno
            .HeaderText = "RefNo"
            .Name = "refno"
            .DataPropertyName = "refno"
            .Width = 75
            .ReadOnly = False
            .Frozen = False
            .Resizable = DataGridViewTriState.[True]
            .ValueType = GetType(String)	' "System.String"
            .MaxInputLength = 50
        End With

        ' The RefNo button, RefDate and its button are hidden, but they still take positions 5 to
        ' 7, so every row array must carry values for them.
        Dim ColumnButtonRefno As New DataGridViewButtonColumn
        With ColumnButtonRefno
            .HeaderText = ">"
            .Name = "h_refno"
            .DataPropertyName = "h_refno"
            .Text = ">"
            .Width = 20
            .ReadOnly = True
            .Frozen = False
            .Resizable = DataGridViewTriState.[True]
            .ValueType = GetType(String)	' "System.String"
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Visible = False
        End With

        Dim ColumnRefdate As New DataGridViewTextBoxColumn
        With ColumnRefdate
            .HeaderText = "RefDate"
            .Name = "refdate"
            .DataPropertyName = "refdate"
            .Width = 80
            .ReadOnly = True	'noneditable
            .Frozen = False
            .Resizable = DataGridViewTriState.[True]
            .ValueType = GetType(String)	' "System.String"
            .MaxInputLength = 50
            .Visible = False
        End With

        Dim ColumnButtonRefdate As New DataGridViewButtonColumn
        With ColumnButtonRefdate
            .HeaderText = ">"
            .Name = "h_refdate"
            .DataPropertyName = "h_refdate"
            .Text = ">"
            .Width = 20
            .ReadOnly = True
            .Frozen = False
            .Resizable = DataGridViewTriState.[True]
            .ValueType = GetType(String)	' "System.String"
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Visible = False
        End With

        Dim ColumnRemarks As New DataGridViewTextBoxColumn
        With ColumnRemarks
            .HeaderText = "Narration"
            .Name = "remarks"
            .DataPropertyName = "remarks"
            .Width = 200
            .ReadOnly = False
            .Frozen = False
            .Resizable = DataGridViewTriState.[True]
            .ValueType = GetType(String)	' "System.String"
            .MaxInputLength = 200
        End With

        Dim ColumnButtonRemarks As New DataGridViewButtonColumn
        With ColumnButtonRemarks
            .HeaderText = ">"
            .Name = "h_remarks"
            .DataPropertyName = "h_remarks"
            .Text = ">"
            .Width = 20
            .ReadOnly = True
            .Frozen = False
            .Resizable = DataGridViewTriState.[True]
            .ValueType = GetType(String)	' "System.String"
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        End With

        ' The debit and credit columns are the only numeric-entry columns; both show two decimals
        ' using the ci format provider.
        Dim ColumnDramount As New DataGridViewNumericTextBoxColumn
        With ColumnDramount
            .HeaderText = "Debit"
            .Name = "dramount"
            .DataPropertyName = "dramount"
            .AllowDecimal = True	'show decimal
            .Width = 90
            .ReadOnly = False
            .Frozen = False
            .Resizable = DataGridViewTriState.[True]
            .ValueType = GetType(Double)	' "System.Double"
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .MaxInputLength = 15
            .DefaultCellStyle.FormatProvider = ci
            .DefaultCellStyle.Format = "N2"
        End With

        Dim ColumnCramount As New DataGridViewNumericTextBoxColumn
        With ColumnCramount
            .HeaderText = "Credit"
            .Name = "cramount"
            .DataPropertyName = "cramount"
            .AllowDecimal = True	'show decimal
            .Width = 90
            .ReadOnly = False
            .Frozen = False
            .Resizable = DataGridViewTriState.[True]
            .ValueType = GetType(Double)
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .MaxInputLength = 15
            .DefaultCellStyle.FormatProvider = ci
            .DefaultCellStyle.Format = "N2"
        End With

        Dim ColumnProjcode As New DataGridViewTextBoxColumn
        With ColumnProjcode
            .HeaderText = "Project"
            .Name = "projcode"
            .DataPropertyName = "projcode"

            .Width = 75
            .ReadOnly = False
            .Frozen = False
            .Resizable = DataGridViewTriState.[True]
            .ValueType = GetType(String)	' "System.String"
            .MaxInputLength = 15
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

        End With

        Dim ColumnButtonProjcode As New DataGridViewButtonColumn
        With ColumnButtonProjcode
            .HeaderText = ">"
            .Name = "h_projcode"
            .DataPropertyName = "h_projcode"
            .Text = ">"
            .Width = 20
            .ReadOnly = True
            .Frozen = False
            .Resizable = DataGridViewTriState.[True]
            .ValueType = GetType(String)	' "System.String"
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        End With

        Dim ColumnProjdesc As New DataGridViewTextBoxColumn
        With ColumnProjdesc
            .HeaderText = "Project"
            .Name = "projdesc"
            .DataPropertyName = "projdesc"
            .ValueType = GetType(String)	' "System.String"
            .Width = 150
            .ReadOnly = True
            .Frozen = False
            .Resizable = DataGridViewTriState.[True]
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .DefaultCellStyle.BackColor = Color.WhiteSmoke
        End With

        ' AllowUserToAddRows is False, so every row comes from code, either here or elsewhere in
        ' the form.
        With DataGridView1
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToResizeColumns = True
            ' Clearing first lets this method run on every reload without stacking duplicate
            ' columns.
            .Columns.Clear()
            ' The index comments give each column's position, which must match the element order
            ' of the arrays built in PopDataGridView.
            .Columns.Add(ColumnTranno) '0
            .Columns.Add(ColumnAcctcode) '1
            .Columns.Add(ColumnButtonAcctcode) '2
            .Columns.Add(ColumnAcctdesc)	'3
            .Columns.Add(ColumnRefno)	'4
            .Columns.Add(ColumnButtonRefno)	'5
            .Columns.Add(ColumnRefdate)	'6
            .Columns.Add(ColumnButtonRefdate)	'7
            .Columns.Add(ColumnRemarks)	'8
            .Columns.Add(ColumnButtonRemarks)	'9
            .Columns.Add(ColumnDramount)	'10
            .Columns.Add(ColumnCramount)	'11
            .Columns.Add(ColumnProjcode)	'12
            .Columns.Add(ColumnButtonProjcode)	'13
            .Columns.Add(ColumnProjdesc)	'14
            .Refresh()
        End With
    End Sub

    Private Sub PopDataGridView()

        ' Old rows are dropped and the columns rebuilt, so each load starts from a fresh layout.
        DataGridView1.Rows.Clear()
        SetupGridView()


        Dim mypart() As String
        Dim dt2 As DataTable
        Dim j As Integer

        ' A blank or all-space voucher number skips the query and leaves an empty grid with all
        ' columns in place.
        If Len(Trim(vochno.Text)) > 0 Then
            'get detail
            mQuery = "Select b.tranno,b.acctcode,c.acctdesc,b.refno,b.refdate,b.remarks,"
            mQuery = mQuery + "b.drcrtype,b.drcrsign,b.amount,b.dramount,b.cramount, "
            mQuery = mQuery + "b.projcode,e.projdesc "
            mQuery = mQuery + "From (((gltran b "
            mQuery = mQuery + "left join glaccts c on c.brancode=b.brancode and c.acctcode=b.acctcode) "
            mQuery = mQuery + "left join glmast a on a.brancode=b.brancode and a.vochtype=b.vochtype and a.vochno=b.vochno) "
            mQuery = mQuery + "left join glprojects e on e.brancode=b.brancode and e.projcode=b.projcode) "
            ' Val turns a non-numeric branch into 0. In the text values each backslash is doubled
            ' first and each single quote second, so O'Neil becomes O''Neil inside the quoted
            ' literal.
            mQuery = mQuery + "where b.brancode=" & Val(brancode.Text) & " and b.vochtype='" & Replace(Replace(vochtype.Text, "\", "\\"), "'", "''") & "' and b.vochno='" & Replace(Replace(vochno.Text, "\", "\\"), "'", "''") & "' "
            ' Sorting by the stored tranno fixes the order that the running line number follows.
            mQuery = mQuery + "order by b.tranno "

            dt2 = getdata(dsnCompType, dsnCompStr, mQuery)
            ' mtranno is a form-level counter, so after the loop it holds the number of rows
            ' added.
            mtranno = 0
            For j = 0 To dt2.Rows.Count - 1
                If Not IsDBNull(dt2.Rows(j).Item("acctcode")) Then
                    mtranno = mtranno + 1
                    ' Fifteen values in column order, with empty strings for the button columns.
                    ' Null text fields become a single space. Amounts become formatted strings, so
                    ' 1234.5 shows as "1,234.50" and null shows as "0.00".
                    mypart = {mtranno, IIf(IsDBNull(dt2.Rows(j).Item("acctcode")), " ", dt2.Rows(j).Item("acctcode")), "", IIf(IsDBNull(dt2.Rows(j).Item("acctdesc")), " ", dt2.Rows(j).Item("acctdesc")), IIf(IsDBNull(dt2.Rows(j).Item("refno")), " ", dt2.Rows(j).Item("refno")), "", IIf(IsDBNull(dt2.Rows(j).Item("refdate")), " ", dt2.Rows(j).Item("refdate")), "", IIf(IsDBNull(dt2.Rows(j).Item("remarks")), " ", dt2.Rows(j).Item("remarks")), "", Format(IIf(IsDBNull(dt2.Rows(j).Item("dramount")), 0, dt2.Rows(j).Item("dramount")), "#,##0.00"), Format(IIf(IsDBNull(dt2.Rows(j).Item("cramount")), 0, dt2.Rows(j).Item("cramount")), "#,##0.00"), IIf(IsDBNull(dt2.Rows(j).Item("projcode")), " ", dt2.Rows(j).Item("projcode")), "", IIf(IsDBNull(dt2.Rows(j).Item("projdesc")), " ", dt2.Rows(j).Item("projdesc"))}
                    DataGridView1.Rows.Add(mypart)
                End If
            Next

        End If
        ' The two amount columns get their Double type and N2 format again after the rows are
        ' added.
        With DataGridView1.Columns("dramount") 'for some reason, need to be re-initiated here during refresh
            .ValueType = GetType(Double)	' "System.Double"
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .DefaultCellStyle.FormatProvider = ci
            .DefaultCellStyle.Format = "N2"
        End With
        With DataGridView1.Columns("cramount") 'for some reason, need to be re-initiated here during refresh
            .ValueType = GetType(Double)	' "System.Double"
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .DefaultCellStyle.FormatProvider = ci
            .DefaultCellStyle.Format = "N2"
        End With
    End Sub

    ''' <summary>
    ''' Handling this event keeps the grid's default error dialog from appearing when a cell value
    ''' cannot be parsed or converted. Cancel is set to True on every such error.
    ''' </summary>
    Private Sub DataGridView1_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles DataGridView1.DataError
        e.Cancel = True
    End Sub

    ''' <summary>
    ''' Only active while AddMode is 1 or more. Clicking a header passes a RowIndex of -1 unchanged.
    ''' </summary>
    Private Sub DataGridView1_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellClick
        If AddMode >= 1 Then
            Call Datagridupdate1(e.RowIndex, False, False)
        End If
    End Sub

    ''' <summary>
    ''' This call differs from the click handler only in passing True as the third argument.
    ''' </summary>
    Private Sub DataGridView1_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellEndEdit
        If AddMode >= 1 Then
            Call Datagridupdate1(e.RowIndex, False, True)
        End If
    End Sub

    ''' <summary>
    ''' While AddMode is 1 or more, F2 calls Datagridupdate1 with row index 0 and both flags True,
    ''' whatever row has focus. Other keys are ignored.
    ''' </summary>
    Private Sub DataGridView1_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles DataGridView1.KeyDown

        If AddMode >= 1 Then
            Select Case e.KeyCode
                Case System.Windows.Forms.Keys.F2
                    Call Datagridupdate1(0, True, True)
            End Select

        End If
    End Sub

    ''' <summary>
    ''' After the grid removes a row, RefrTotal is called so the totals are computed again from the
    ''' rows that remain.
    ''' </summary>
    Private Sub DataGridView1_UserDeletedRow(sender As Object, e As System.Windows.Forms.DataGridViewRowEventArgs) Handles DataGridView1.UserDeletedRow
        RefrTotal()
    End Sub

#End Region 'DataGridView1

End Class
