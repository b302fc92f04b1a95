Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' An FTP server (Debian's python3-pyftpdlib) and a web server over the same folder on this
''' machine, as adsetup names them for attachments.
''' </summary>
Public Class DocServers
    Implements IDisposable

    ''' <summary>
    ''' Each fixture gets its own folder under the temp path. The GUID in "N" form is 32 hex digits
    ''' with no dashes, so separate runs never share files. Both servers serve this one folder.
    ''' </summary>
    Public ReadOnly Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "norrino-docs-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Both ports are set as field initialisers, so they already hold their numbers when the
    ''' constructor builds the server command lines from them.
    ''' </summary>
    Public ReadOnly FtpPort As Integer = FreePort(), WebPort As Integer = FreePort()
    ''' <summary>
    ''' Holds the two server processes so that Dispose can kill them.
    ''' </summary>
    Private ReadOnly Servers As New List(Of Process)

    Public Sub New()
        IO.Directory.CreateDirectory(Folder)
        ' Starts a Python pyftpdlib FTP server on loopback at FtpPort. It has write permission
        ' (-w) over Folder and one login whose user name matches the one AttachmentsOn writes into
        ' adsetup.
        Servers.Add(Process.Start("/usr/bin/python3", "-m pyftpdlib -i 127.0.0.1 -p " & FtpPort & " -w -d " & Folder & " -u docs -P secret"))
        ' Python's http.server serves its working directory. That is why WorkingDirectory is
        ' Folder, and why a file's web address is just the port plus its file name.
        Servers.Add(Process.Start(New ProcessStartInfo("/usr/bin/python3", "-m http.server --bind 127.0.0.1 " & WebPort) With {.WorkingDirectory = Folder, .UseShellExecute = False}))
        ' Waits for each server to accept connections, trying up to 50 times, 100 ms apart, which
        ' is about 5 seconds per port. The first successful connect ends the inner loop; if none
        ' succeeds, the loop falls through without raising.
        For Each port In {FtpPort, WebPort}
            For i = 1 To 50
                Try
                    ' The connection is only a probe and is closed at once. A SocketException
                    ' means nothing is listening on the port yet.
                    Using c As New TcpClient("127.0.0.1", port)
                    End Using
                    Exit For
                Catch ex As SocketException
                    Threading.Thread.Sleep(100)
                End Try
            Next
        Next
    End Sub

    ''' <summary>
    ''' Binding to port 0 makes the OS assign an unused loopback port. The number is read and the
    ''' listener is stopped again. SaveUploadsTheAttachmentOrSaysWhyNot also calls this to get a
    ''' port where no FTP server is running.
    ''' </summary>
    Public Shared Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        FreePort = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

    ''' <summary>
    ''' Kills both server processes; Folder and its files stay on disk.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p In Servers
            p.Kill()
        Next
    End Sub

End Class

''' <summary>Picking, uploading, viewing and clearing a voucher's attachment.</summary>
Public Class AttachmentTests
    Implements IClassFixture(Of DocServers)

    Private ReadOnly Docs As DocServers
    ''' <summary>
    ''' Voucher numbers in these tests are this four-digit year-and-month prefix followed by a
    ''' four-digit counter.
    ''' </summary>
    Private Shared ReadOnly Month As String = Format(Today, "yyMM")
    Private ReadOnly Picked As String = IO.Path.Combine(IO.Path.GetTempPath(), "norrino-pick", "inv.txt")

    Public Sub New(ByVal servers As DocServers)
        Docs = servers
        ' The test class is constructed again for each test, so the picked file is rewritten with
        ' known content before every test.
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(Picked))
        IO.File.WriteAllText(Picked, "invoice 42")
    End Sub

    ''' <summary>Switches attachments on for branch 1, with the FTP server at ftpPort.</summary>
    Private Sub AttachmentsOn(ByVal ftpPort As Integer)
        ' Changes only branch 1's setup row. The FTP host carries the port because the server is
        ' not on the default one. The web URL ends in "/" so that a file name can be appended to
        ' it.
        Sql("update adsetup set docs_attachments=1,FTP_HostName_Docs=@p0,FTP_UserName_Docs='docs',FTP_Password_Docs='secret',Web_URL_Docs=@p1 where brancode=1",
            "ftp://127.0.0.1:" & ftpPort, "http://127.0.0.1:" & Docs.WebPort & "/")
    End Sub

    ''' <summary>With attachments on, puts a saved voucher whose document is inv.txt.</summary>
    Private Sub SavedWithAttachment(ByVal no As String)
        AttachmentsOn(Docs.FtpPort)
        AddVoucher(no, Today, {"1001", 10D, 0D}, {"4001", 0D, 10D})
        ' The update has no where clause, so it names the attachment on every glmast row without
        ' going through the picker.
        Sql("update glmast set docname='inv.txt'")
    End Sub

    ''' <summary>Picks the file in the open-file dialog as a user would: types its path and Enter.</summary>
    Private Sub PickTheFile(ByVal f As NorriNo)
        ' The dialog handler is set up before the click that opens the dialog. It types the path,
        ' lets the dialog process the keystrokes, then presses the dialog's Open button.
        WhenOpen(Of Form)(Sub(dlg)
                              SendKeys.SendWait(Picked)
                              Application.DoEvents()
                              ' Depth-first search: a Button whose text is "Open" is returned as
                              ' it is. Otherwise each child is searched in turn and the first
                              ' match wins; Nothing comes back if there is none.
                              Dim open As Func(Of Control, Button) = Function(c) If(TryCast(c, Button)?.Text = "Open", TryCast(c, Button), c.Controls.Cast(Of Control)().Select(Function(x) open(x)).FirstOrDefault(Function(b) b IsNot Nothing))
                              open(dlg).PerformClick()
                          End Sub, "DialogForm")
        f.PickFile.PerformClick()
    End Sub

    <Fact>
    Public Sub PickCopiesTheFileIntoDocuments()
        ' With the default setup, none of the four attachment controls show. Or over the Booleans
        ' fails the assert if any one of them is visible.
        OnScreen(FormTag(), Sub(f) Assert.False(f.docname.Visible Or f.PickFile.Visible Or f.cmdView.Visible Or f.cmdClear.Visible))
        OnScreenWith(Sub() AttachmentsOn(Docs.FtpPort), FormTag(),
                     Sub(f)
                         Assert.True(f.docname.Visible And f.PickFile.Visible And f.cmdView.Visible And f.cmdClear.Visible)
                         ' Picking stays disabled until New starts a voucher.
                         Assert.False(f.PickFile.Enabled)
                         Press(f.cmdNew)
                         PickTheFile(f)
                         Assert.Equal("inv.txt", f.docname.Text)
                         ' The picked file is copied, under its own name, into a documents folder
                         ' below the test's base directory.
                         Assert.Equal("invoice 42", IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "documents", "inv.txt")))
                     End Sub)
    End Sub

    <Fact>
    Public Sub SaveUploadsTheAttachmentOrSaysWhyNot()
        Dim said As New List(Of String)
        ' The first pass uses the running FTP server. The second uses a fresh free port where
        ' nothing listens, so that upload has to fail.
        For Each port In {Docs.FtpPort, DocServers.FreePort()}
            OnScreenWith(Sub() AttachmentsOn(port), FormTag(),
                         Sub(f)
                             Press(f.cmdNew)
                             EntryTests.AddLine(f, "1001", "10", "0")
                             EntryTests.AddLine(f, "4001", "0", "10")
                             PickTheFile(f)
                             ' The save's message box is answered with OK and its text is added to
                             ' said. said(0) therefore comes from the working server and said(1)
                             ' from the failing one.
                             Answer("OK", said)
                             Press(f.cmdSav)
                             Assert.Equal(Month & "0001", f.vochno.Text)
                             Assert.Equal("inv.txt", f.docname.Text)
                             ' Even when the upload fails, the name stays on the form and is
                             ' stored in glmast.
                             Assert.Equal("inv.txt", Rows("select docname from glmast").Rows(0)!docname)
                         End Sub)
        Next
        Assert.StartsWith("Backup File [", said(0))
        Assert.EndsWith("inv.txt] successfully uploaded to ftp.......", said(0))
        ' The uploaded file is named branch, voucher type, number and original name joined by
        ' underscores. For example, 1, JV, the month prefix plus 0001, and inv.txt.
        Assert.Equal("invoice 42", IO.File.ReadAllText(IO.Path.Combine(Docs.Folder, "1_JV_" & Month & "0001_inv.txt")))
        Assert.DoesNotContain("successfully", said(1))
        ' The failure message must hold some text, but not the success wording.
        Assert.NotEqual("", said(1).Trim())
    End Sub

    <Fact>
    Public Sub ViewDocumentOpensItsWebAddress()
        Dim no As String = Month & "0001"
        Dim opened As String = IO.Path.Combine(Docs.Folder, "opened.txt")
        Dim browser As String = IO.Path.Combine(Docs.Folder, "browser.sh")
        ' BROWSER points at a script that writes its first argument into opened.txt. This lets the
        ' test see the address that was opened without a real browser.
        IO.File.WriteAllText(browser, "#!/bin/sh" & vbLf & "echo ""$1"" > " & opened & vbLf)
        Process.Start("chmod", "+x " & browser).WaitForExit()
        Environment.SetEnvironmentVariable("BROWSER", browser)
        ' Puts the file straight into the served folder under its uploaded name, as if an earlier
        ' save had sent it.
        IO.File.WriteAllText(IO.Path.Combine(Docs.Folder, "1_JV_" & no & "_inv.txt"), "invoice 7")
        OnScreenWith(Sub() SavedWithAttachment(no), FormTag(linkdoc:=no),
                     Sub(f)
                         Assert.Equal("inv.txt", f.docname.Text)
                         f.cmdView.PerformClick()
                     End Sub)
        ' The script runs as its own process, so the test polls for its output, up to 100 tries
        ' 100 ms apart.
        For i = 1 To 100
            If IO.File.Exists(opened) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Dim url As String = IO.File.ReadAllText(opened).Trim()
        Assert.Equal("http://127.0.0.1:" & Docs.WebPort & "/1_JV_" & no & "_inv.txt", url)
        ' Downloading the address through the web server proves it leads to the stored file.
        Assert.Equal("invoice 7", New WebClient().DownloadString(url))
    End Sub

    <Fact>
    Public Sub ClearEmptiesTheNameOnlyWhileEditing()
        Dim no As String = Month & "0001"
        OnScreenWith(Sub() SavedWithAttachment(no), FormTag(linkdoc:=no),
                     Sub(f)
                         ' While a saved voucher is only being viewed, Clear is disabled; it works
                         ' only after Edit.
                         Assert.False(f.cmdClear.Enabled)
                         Press(f.cmdEdt)
                         f.cmdClear.PerformClick()
                         Assert.Equal("", f.docname.Text)
                         Press(f.cmdSav)
                         ' The cleared name is saved as an empty string.
                         Assert.Equal("", Rows("select docname from glmast").Rows(0)!docname)
                     End Sub)
    End Sub

End Class
