' Partial Windows Forms class holding the form's disposal logic, two toolbar controls and
' form-level state fields; the constructor calls InitializeComponent.
Imports System.Data.Odbc
Imports MySql.Data.MySqlClient

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class NorriNo
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes the base Dispose run even if disposing the component container throws.
        Try
            ' The container is only released on an explicit Dispose call (disposing True), and is
            ' skipped when it was never created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cmdFind As ToolStripButton
    Friend WithEvents ToolStripSeparator8 As ToolStripSeparator

#Region "Variable Declaration"
    Dim ActiInit, CurRec, AddMode, misErrors As VariantType, mQuery As String
    Dim MaxCode, CurrCode As VariantType
    Dim mtranno As Integer
    Dim dtFindHelpData As DataTable
    Dim mFindQuery, mFindCond, mErrMessage As String
    Dim mCurrDate As Date
    Dim mCorrCode As String
    Dim mRemarksRow As DataGridViewRow
    Dim AlowAdd, AlowEdt, AlowDel, AlowPrnt As Boolean
    ''' <summary>
    ''' Display pattern giving a two-digit day, abbreviated month name and four-digit year.
    ''' </summary>
    Dim mdtfmtdisp As String = "dd/MMM/yyyy"
    Private mSaveDoc As Boolean = False
    ''' <summary>
    ''' Culture is fixed to en-US, independent of the machine's regional settings.
    ''' </summary>
    Private ci As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CreateSpecificCulture("en-US")
#End Region

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
