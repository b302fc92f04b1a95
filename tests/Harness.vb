Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Threading
Imports MySql.Data.MySqlClient

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Opens the screen as the shell does and drives it on one UI thread; resets the database from
''' db/ before each test; answers the modal dialogs the screen opens.
''' </summary>
Friend Module Harness

    Public Const ConnStr As String = "server=127.0.0.1;database=norrino;uid=norrino;pwd=norrino"
    Private ReadOnly DbDir As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "db"))
    Private ReadOnly Work As New BlockingCollection(Of Action)
    Private UiThread As Thread

    Public Function FormTag(Optional ByVal access As String = "11111", Optional ByVal linkdoc As String = "", Optional ByVal userid As String = "ADMIN") As String
        Return "<CTYPE>MYSQL</CTYPE><CSTR>" & ConnStr & "</CSTR><CID>1</CID><BID>1</BID><UID>" & userid & "</UID>" &
            "<MDES>Journal Voucher</MDES><FPAR>JV</FPAR><YID>" & Now.Year & "</YID><ACCESS>" & access & "</ACCESS><LINKDOC>" & linkdoc & "</LINKDOC>"
    End Function

    ''' <summary>Drops and recreates the tables and loads the sample rows.</summary>
    Public Sub ResetDb()
        Sql(IO.File.ReadAllText(IO.Path.Combine(DbDir, "schema.sql")) & IO.File.ReadAllText(IO.Path.Combine(DbDir, "sample.sql")))
    End Sub

    Public Sub Sql(ByVal text As String, ByVal ParamArray values() As Object)
        Using conn As New MySqlConnection(ConnStr)
            conn.Open()
            Using cmd As New MySqlCommand(text, conn)
                For i = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Function Rows(ByVal text As String) As DataTable
        Dim dt As New DataTable
        Using da As New MySqlDataAdapter(text, ConnStr)
            da.Fill(dt)
        End Using
        Return dt
    End Function

    ''' <summary>
    ''' Puts a voucher in glmast and gltran: each line is (acctcode, debit, credit).
    ''' </summary>
    Public Sub AddVoucher(ByVal vochno As String, ByVal vochdate As Date, ByVal ParamArray lines()() As Object)
        Sql("insert into glmast(brancode,vochtype,vochno,vochdate,iscancel,entruser,entrdttm,updtuser,updtdttm) values(1,'JV',@p0,@p1,0,'ADMIN','20260101 10:00','CLERK','20260102 11:00')", vochno, vochdate)
        For i = 0 To lines.Length - 1
            Dim dr As Decimal = lines(i)(1), cr As Decimal = lines(i)(2)
            Sql("insert into gltran(brancode,vochtype,vochno,tranno,vochdate,acctcode,remarks,projcode,amount,drcrtype,drcrsign,dramount,cramount,iscancel) " &
                "values(1,'JV',@p0,@p1,@p2,@p3,'',0,@p4,@p5,@p6,@p7,@p8,0)", vochno, i + 1, vochdate, lines(i)(0), Math.Abs(dr - cr), If(dr >= cr, "D", "C"), If(dr >= cr, 1, -1), dr, cr)
        Next
    End Sub

    ''' <summary>Runs body on the one UI thread that every test shares, and waits for it.</summary>
    Public Sub OnUi(ByVal body As Action)
        If UiThread Is Nothing Then
            IO.Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory)
            ' A window manager activates the screen as on a desktop; SendKeys goes to the active window.
            Process.Start("openbox")
            Thread.Sleep(1000)
            UiThread = New Thread(Sub()
                                      For Each a In Work.GetConsumingEnumerable()
                                          a()
                                      Next
                                  End Sub)
            UiThread.IsBackground = True
            UiThread.SetApartmentState(ApartmentState.STA)
            UiThread.Start()
        End If
        Dim err As Exception = Nothing
        Dim done As New ManualResetEventSlim
        Work.Add(Sub()
                     Try
                         body()
                     Catch ex As Exception
                         err = ex
                     Finally
                         done.Set()
                     End Try
                 End Sub)
        If Not done.Wait(TimeSpan.FromMinutes(2)) Then Throw New TimeoutException("the screen did not finish")
        If err IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(err).Throw()
    End Sub

    ''' <summary>
    ''' Resets the database, runs prepare, opens the screen through MAINCLASS.callform and
    ''' ShowDialog, runs each step from the screen's own message loop once the screen is the active
    ''' window, then closes it.
    ''' </summary>
    Public Sub OnScreenWith(ByVal prepare As Action, ByVal tag As String, ByVal ParamArray steps() As Action(Of NorriNo))
        ResetDb()
        If prepare IsNot Nothing Then prepare()
        OnUi(Sub()
                 Dim err As Exception = Nothing
                 Dim f As NorriNo = New MAINCLASS().callform(tag)
                 Dim tmr As New Windows.Forms.Timer With {.Interval = 100}
                 Dim nextStep As Integer = 0
                 AddHandler tmr.Tick, Sub()
                                          If Form.ActiveForm IsNot f Then Exit Sub
                                          tmr.Stop()
                                          Try
                                              steps(nextStep)(f)
                                              nextStep += 1
                                          Catch ex As Exception
                                              err = ex
                                          End Try
                                          If err Is Nothing AndAlso nextStep < steps.Length Then tmr.Start() Else f.Close()
                                      End Sub
                 AddHandler f.Shown, Sub() tmr.Start()
                 f.ShowDialog()
                 tmr.Dispose()
                 f.Dispose()
                 If err IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(err).Throw()
             End Sub)
    End Sub

    Public Sub OnScreen(ByVal tag As String, ByVal ParamArray steps() As Action(Of NorriNo))
        OnScreenWith(Nothing, tag, steps)
    End Sub

    ''' <summary>Clicks a toolbar button as a user would: only when it is enabled.</summary>
    Public Sub Press(ByVal item As ToolStripItem)
        Assert.True(item.Enabled, item.Text & " is disabled")
        item.PerformClick()
    End Sub

    ''' <summary>
    ''' Waits for the next modal dialog of type T to open and become the active window, as a user
    ''' would, then runs answer on it. Returns at once; the answer runs inside the dialog's own
    ''' message loop.
    ''' </summary>
    Public Sub WhenOpen(Of T As Form)(ByVal answer As Action(Of T), Optional ByVal typeName As String = Nothing)
        Dim tmr As New Windows.Forms.Timer With {.Interval = 50}
        AddHandler tmr.Tick, Sub()
                                 Dim dlg As T = Application.OpenForms.OfType(Of T)().LastOrDefault(Function(f) f.Visible AndAlso f.Modal AndAlso f Is Form.ActiveForm AndAlso (typeName Is Nothing OrElse f.GetType().Name = typeName) AndAlso Not TypeOf f Is NorriNo)
                                 If dlg Is Nothing Then Exit Sub
                                 tmr.Stop()
                                 tmr.Dispose()
                                 answer(dlg)
                             End Sub
        tmr.Start()
    End Sub

    ''' <summary>
    ''' Answers the next message box with the button whose text is given, and records its text.
    ''' </summary>
    Public Function Answer(ByVal button As String, Optional ByVal said As List(Of String) = Nothing) As List(Of String)
        If said Is Nothing Then said = New List(Of String)
        WhenOpen(Of Form)(Sub(box)
                              said.Add(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
                              Dim buttons As Button() = box.GetType().GetField("buttons", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)
                              buttons.First(Function(b) b IsNot Nothing AndAlso b.Text.Replace("&", "") = button).PerformClick()
                          End Sub, "MessageBoxForm")
        Return said
    End Function

    ''' <summary>Hands a key press to ctl's key pre-processing, as the message loop does.</summary>
    Public Sub KeyIn(ByVal ctl As Control, ByVal key As Keys)
        ctl.PreProcessMessage(Message.Create(ctl.Handle, &H100, New IntPtr(key), IntPtr.Zero))
    End Sub

    ''' <summary>Raises a grid event as the keyboard or mouse would.</summary>
    Public Sub Raise(ByVal ctl As Control, ByVal onEvent As String, ByVal args As EventArgs)
        ctl.GetType().GetMethod(onEvent, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {args.GetType()}, Nothing).Invoke(ctl, {args})
    End Sub

End Module
