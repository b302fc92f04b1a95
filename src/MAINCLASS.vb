''' <summary>
''' The entry point the ERP shell looks up as NORRINO.MAINCLASS. callform takes the form tag, sets
''' up the session from it and hands back the Journal Voucher screen for the shell to show.
''' </summary>
Public Class MAINCLASS

    Public Function callform(ByVal formtag As Object) As NorriNo
        Para2Var(formtag)
        InitSetup()
        Return New NorriNo
    End Function

End Class
