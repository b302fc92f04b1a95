''' <summary>
''' Checks the screen's opening state: its caption, the selected branch and voucher type, and that
''' New is enabled while Save is disabled.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub ShellOpensTheScreenOnTheSampleRows()
        OnScreen(FormTag(), Sub(f)
                                ' StartsWith lets the caption carry more text after the version.
                                Assert.StartsWith("Journal Voucher @ Norrino Trading (ADMIN) Ver. 1.0.0.0", f.Text)
                                Assert.Equal("1 - Head Office", f.cmdSwBranch.Text)
                                Assert.Equal("JV", f.vochtype.Text)
                                Assert.True(f.cmdNew.Enabled)
                                Assert.False(f.cmdSav.Enabled)
                            End Sub)
    End Sub

End Class
