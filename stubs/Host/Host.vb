' Stands in for the ERP shell. It does the shell's part of starting a component, as the shell's
' ShowSource does, and no more: it loads components\NORRINO.dll from its working folder, creates
' NORRINO.MAINCLASS, calls callform with the form tag given on its command line and shows the
' screen it returns with ShowDialog.
Module Host

    Sub Main(ByVal args() As String)
        Dim oAsmb As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(IO.Path.Combine(IO.Directory.GetCurrentDirectory(), "components", "NORRINO.dll"))
        Dim o As Object = Activator.CreateInstance(oAsmb.GetType("NORRINO.MAINCLASS"))
        Dim oDLL As Object = o.callform(args(0))
        oDLL.ShowDialog()
    End Sub

End Module
