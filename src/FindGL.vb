Imports MySql.Data.MySqlClient

''' <summary>
''' The voucher lookup behind the Find button. HelpShow fills vochtype and brancode before it opens
''' the dialog, and reads the pick back from sHelpSele and sHelpText.
''' </summary>
Public Class FindGL

    ''' <summary>
    ''' Load clears sHelpSele, so closing the window any way other than OK leaves it False and the
    ''' caller sees no pick.
    ''' </summary>
    Private Sub FindGL_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        sHelpSele = False
        Me.Text = sHelpCapt
        ' The branch's vouchers of this type, newest first.
        DataGridView1.DataSource = getdata(dsnCompType, dsnCompStr, "select vochno,vochdate from glmast where brancode=@brancode and vochtype=@vochtype order by vochdate desc,vochno desc",
                                           New MySqlParameter("@brancode", Val(brancode.Text)), New MySqlParameter("@vochtype", Trim(vochtype.Text)))
        DataGridView1.Columns(0).Width = 150
        DataGridView1.Columns(1).Width = 150
    End Sub

    ''' <summary>
    ''' Focus goes to the grid on each activation, so arrow keys move through the rows at once.
    ''' </summary>
    Private Sub FindGL_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        DataGridView1.Focus()
    End Sub

    ''' <summary>
    ''' Enter and Escape are caught here before the grid sees them, since the grid would otherwise
    ''' take Enter to move down a row; returning True stops further handling.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        If keyData = Keys.Enter Then
            cmdOK_Click(Me, EventArgs.Empty)
            Return True
        ElseIf keyData = Keys.Escape Then
            cmdCan_Click(Me, EventArgs.Empty)
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' With no current row, as with an empty result, the dialog closes with sHelpSele still
        ' False.
        If DataGridView1.CurrentRow IsNot Nothing Then
            sHelpSele = True
            ' The cell name "vochno" matches the first column that the Load query selects.
            sHelpText = DataGridView1.CurrentRow.Cells("vochno").Value.ToString
        End If
        Me.Close()
    End Sub

    Private Sub DataGridView1_CellDoubleClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles DataGridView1.CellDoubleClick
        ' RowIndex is -1 for the header row, so double-clicking a header picks nothing.
        If e.RowIndex >= 0 Then cmdOK_Click(sender, e)
    End Sub

    Private Sub cmdCan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCan.Click
        ' Cancel clears both values, so text left in sHelpText by an earlier pick is not handed
        ' back.
        sHelpSele = False
        sHelpText = ""
        Me.Close()
    End Sub

End Class
