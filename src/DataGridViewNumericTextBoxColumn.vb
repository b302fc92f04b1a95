''' <summary>
''' A text box column for amounts. Its cells take typed digits only, and one decimal point when
''' AllowDecimal is True.
''' </summary>
Public Class DataGridViewNumericTextBoxColumn
    Inherits DataGridViewTextBoxColumn

    Public Property AllowDecimal As Boolean

    Public Sub New()
        CellTemplate = New DataGridViewNumericTextBoxCell
    End Sub

    Public Overrides Function Clone() As Object
        Dim col As DataGridViewNumericTextBoxColumn = MyBase.Clone()
        col.AllowDecimal = AllowDecimal
        Return col
    End Function

End Class

Public Class DataGridViewNumericTextBoxCell
    Inherits DataGridViewTextBoxCell

    Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, ByVal dataGridViewCellStyle As DataGridViewCellStyle)
        MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)
        ' The grid shares one editing box among all its text columns, so the handler is attached
        ' once and checks which column is being edited.
        RemoveHandler DataGridView.EditingControl.KeyPress, AddressOf NumericKeyPress
        AddHandler DataGridView.EditingControl.KeyPress, AddressOf NumericKeyPress
    End Sub

    Private Shared Sub NumericKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        Dim box As DataGridViewTextBoxEditingControl = sender
        Dim col As DataGridViewNumericTextBoxColumn = TryCast(box.EditingControlDataGridView.CurrentCell.OwningColumn, DataGridViewNumericTextBoxColumn)
        If col Is Nothing OrElse Char.IsControl(e.KeyChar) OrElse Char.IsDigit(e.KeyChar) Then Exit Sub
        ' A point is taken when decimals are allowed and the text keeps at most one.
        If e.KeyChar = "." AndAlso col.AllowDecimal AndAlso (Not box.Text.Contains(".") OrElse box.SelectedText.Contains(".")) Then Exit Sub
        e.Handled = True
    End Sub

End Class
