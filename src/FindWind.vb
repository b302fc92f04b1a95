''' <summary>
''' Shows a lookup dialog that runs a search query built from shared settings and lists the rows in
''' a grid. The caller sets the shared values first: base query, fixed condition, search column,
''' extra clause, sort order and return column. Then it shows the form and reads sHelpSele and
''' sHelpText after it closes. Find_Now rebuilds the statement from the search text, and the grid
''' and key handlers keep TextBox2 holding the current row's return value. OK, Enter or double-click
''' commits TextBox2 into sHelpText with sHelpSele True. Cancel or Escape clears both.
''' </summary>
Public Class FindWind
    Dim mQuery As String
    Dim dtFindHelpData As New DataTable
    Dim helpacti As Integer
    Dim colwidth As Integer

    Dim mTopFindNumbers As String = sTopFindNumbers
    Dim mTopFindSw As Integer = 0


    ''' <summary>
    ''' sHelpSele is reset here so that closing the window any other way reports no selection. When
    ''' the saved auto-refresh preference is on, the list is filled before the user types anything.
    ''' </summary>
    Private Sub frmFindWind_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        helpacti = 0
        sHelpSele = False
        Me.Text = sHelpCapt
        AutoRefresh.Checked = sFindAutoRefr
        If AutoRefresh.Checked = True Then
            Find_Now()
        End If
        TextBox1.Focus()

    End Sub
    Private Sub Find_Now()


        ' The search filter is added only for non-blank text. For example, with sHelpCond1
        ' "active=1", sHelpColName "name" and input "O'Neil", this gives " and (name like
        ' '%O''Neil%') ". Doubling the quote keeps the input inside the SQL literal. Without a
        ' fixed condition, the filter opens with " (" so no dangling "and" is produced.
        If Len(Trim(TextBox1.Text)) > 0 Then
            sHelpCond2 = IIf(Len(Trim(sHelpCond1)) <> 0, " and (", " (") & sHelpColName & " like '%" & Replace(Trim(TextBox1.Text), "'", "''") & "%') "
        Else
            sHelpCond2 = ""
        End If
        sHelpRSet = sHelpQuery
        ' The WHERE keyword is written only if at least one condition is non-blank. sHelpQuery2
        ' always sits between the conditions and ORDER BY, so it must be valid SQL in that
        ' position.
        If Len(Trim(sHelpCond1)) <> 0 Or Len(Trim(sHelpCond2)) <> 0 Then
            sHelpRSet = sHelpRSet & " where " & sHelpCond1 & " " & sHelpCond2
        End If
        sHelpRSet = sHelpRSet & " " & sHelpQuery2 & " order by " & sHelpOrder
        dtFindHelpData = getdata(dsnCompType, dsnCompStr, sHelpRSet)
        DataGridView1.DataSource = dtFindHelpData.DefaultView
        SetupGridView()
        ' TextBox2 is cleared first so that an empty result commits an empty string rather than a
        ' stale value.
        TextBox2.Text = ""
        With DataGridView1
            ' The first row is primed as the pending pick, so OK or Enter right after a search
            ' returns the top match. The value comes from column 0 when that column's name matches
            ' sHelpRetuCol, ignoring case, and from column 1 otherwise. A DBNull value becomes a
            ' single space.
            If .Rows.Count <> 0 Then
                If UCase(.Columns(0).Name) = UCase(sHelpRetuCol) Then
                    If IsDBNull(.Rows(0).Cells(0).Value) Then
                        TextBox2.Text = " "
                    Else
                        TextBox2.Text = .Rows(0).Cells(0).Value
                    End If
                Else
                    If IsDBNull(.Rows(0).Cells(1).Value) Then
                        TextBox2.Text = " "
                    Else
                        TextBox2.Text = .Rows(0).Cells(1).Value
                    End If
                End If
            End If
        End With

    End Sub

    Private Sub frmFindWind_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        TextBox1.Focus()
    End Sub

    ''' <summary>
    ''' This setup runs after every rebind. It sets widths on columns 0 and 1, so the query must
    ''' return at least two columns.
    ''' </summary>
    Private Sub SetupGridView()


        Dim dgvCellStyle As DataGridViewCellStyle = DataGridView1.ColumnHeadersDefaultCellStyle
        dgvCellStyle.BackColor = Color.Navy
        dgvCellStyle.ForeColor = Color.White
        dgvCellStyle.Font = New Font(DataGridView1.Font, FontStyle.Bold)
        dgvCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

        With DataGridView1
            .ReadOnly = True
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.DisplayedCellsExceptHeaders
            .ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
            .CellBorderStyle = DataGridViewCellBorderStyle.Single
            .GridColor = Color.Black
            .RowHeadersVisible = False
            .Columns(0).Width = 150
            .Columns(1).Width = 350
            .SelectionMode = DataGridViewSelectionMode.CellSelect
            .MultiSelect = False
        End With

    End Sub

    ''' <summary>
    ''' A double-click on a data row both selects the row and commits it. A DBNull value here gives
    ''' an empty string rather than a space. Column 1 is copied into the search box as a display
    ''' echo.
    ''' </summary>
    Private Sub DataGridView1_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellDoubleClick
        If DataGridView1.Rows.Count > 0 And e.RowIndex >= 0 Then
            With DataGridView1
                If UCase(.Columns(0).Name) = UCase(sHelpRetuCol) Then
                    If IsDBNull(.Rows(e.RowIndex).Cells(0).Value) Then
                        TextBox2.Text = ""
                    Else
                        TextBox2.Text = .Rows(e.RowIndex).Cells(0).Value
                    End If
                Else
                    If IsDBNull(.Rows(e.RowIndex).Cells(1).Value) Then
                        TextBox2.Text = ""
                    Else
                        TextBox2.Text = .Rows(e.RowIndex).Cells(1).Value
                    End If
                End If
                ' Echoing the pick into the search box must not search again and change TextBox2.
                AutoRefresh.Checked = False
                If IsDBNull(.Rows(e.RowIndex).Cells(1).Value) Then
                    TextBox1.Text = ""
                Else
                    TextBox1.Text = .Rows(e.RowIndex).Cells(1).Value
                End If
            End With
        End If
        ' This commit runs even when the double-clicked row index was negative, such as a header.
        ' In that case the value already in TextBox2 is returned.
        sHelpSele = True
        sHelpText = TextBox2.Text
        Me.Close()
    End Sub

    ''' <summary>
    ''' Scrolling refreshes TextBox2 from the first selected row, using the same return-column rule.
    ''' Nothing happens when no row is selected or when the selected row is the last one.
    ''' </summary>
    Private Sub DataGridView1_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles DataGridView1.Scroll
        If DataGridView1.SelectedRows.Count > 0 Then
            If DataGridView1.SelectedRows(0).Index = DataGridView1.Rows.Count - 1 Then
                Return
            End If
            With DataGridView1
                If UCase(.Columns(0).Name) = UCase(sHelpRetuCol) Then
                    If IsDBNull(.SelectedRows(0).Cells(0).Value) Then
                        TextBox2.Text = ""
                    Else
                        TextBox2.Text = .SelectedRows(0).Cells(0).Value
                    End If
                Else
                    If IsDBNull(.SelectedRows(0).Cells(1).Value) Then
                        TextBox2.Text = ""
                    Else
                        TextBox2.Text = .SelectedRows(0).Cells(1).Value
                    End If
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Enter and Escape in the grid behave like OK and Cancel. The text box and the form repeat the
    ''' same handling so that either key works wherever focus is.
    ''' </summary>
    Private Sub DataGridView1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGridView1.KeyDown
        If e.KeyCode = Keys.Enter Then
            sHelpSele = True
            sHelpText = TextBox2.Text
            Me.Close()
        ElseIf e.KeyCode = Keys.Escape Then
            sHelpSele = False
            sHelpText = ""
            Me.Close()
        End If

    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        sHelpSele = True
        sHelpText = TextBox2.Text
        Me.Close()
    End Sub

    ''' <summary>
    ''' Cancel clears sHelpText as well as sHelpSele, so a caller that only reads the text also gets
    ''' nothing.
    ''' </summary>
    Private Sub cmdCan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCan.Click
        sHelpSele = False
        sHelpText = ""
        Me.Close()

    End Sub

    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        If e.KeyCode = Keys.Enter Then
            sHelpSele = True
            sHelpText = TextBox2.Text
            Me.Close()
        ElseIf e.KeyCode = Keys.Escape Then
            sHelpSele = False
            sHelpText = ""
            Me.Close()
        End If
    End Sub

    Private Sub frmFindWind_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            sHelpSele = True
            sHelpText = TextBox2.Text
            Me.Close()
        ElseIf e.KeyCode = Keys.Escape Then
            sHelpSele = False
            sHelpText = ""
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' With auto-refresh on, every keystroke re-runs the query and rebinds the grid.
    ''' </summary>
    Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        If AutoRefresh.Checked = True Then
            Find_Now()
        End If
    End Sub

    ''' <summary>
    ''' RowEnter keeps TextBox2 in step as the current row moves, for example by arrow keys. Enter
    ''' then commits the highlighted row and not the first one.
    ''' </summary>
    Private Sub DataGridView1_RowEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.RowEnter
        If UCase(DataGridView1.Columns(0).Name) = UCase(sHelpRetuCol) Then
            If IsDBNull(DataGridView1.Rows(e.RowIndex).Cells(0).Value) Then
                TextBox2.Text = " "
            Else
                TextBox2.Text = DataGridView1.Rows(e.RowIndex).Cells(0).Value
            End If
        Else
            If IsDBNull(DataGridView1.Rows(e.RowIndex).Cells(1).Value) Then
                TextBox2.Text = " "
            Else
                TextBox2.Text = DataGridView1.Rows(e.RowIndex).Cells(1).Value
            End If
        End If
    End Sub

    Private Sub DataGridView1_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellContentClick

    End Sub

    ''' <summary>
    ''' The manual search path, for when auto-refresh is off.
    ''' </summary>
    Private Sub FindNow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FindNow.Click
        Find_Now()
    End Sub
End Class
