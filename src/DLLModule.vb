''' <summary>
''' Holds the session state shared by every caller as public module fields: connection details,
''' company and branch codes, user rights, financial year bounds, setup account codes and date
''' formats. Para2Var fills the connection details and codes from a tagged parameter string.
''' InitSetup then loads company, branch list, branch, user, year, setup and posting data through
''' getdata, and each Init routine clears its fields before querying so that a missing row leaves
''' defaults. Para2Var must run first because every query uses the connection and codes it sets, and
''' InitYear must run before ChckPerd, which tests dates against the loaded year bounds.
''' </summary>
Module DLLModule

    Public sAccess, sLinkDoc As String
    Public sisDemo As Boolean, sisValidity As Boolean
    Public sValidDate As Date

    ''' <summary>
    ''' Both codes are 0 until Para2Var sets them, and they are joined straight into the where
    ''' clauses of InitComp, InitBranch, InitPosting and InitStup.
    ''' </summary>
    Public sCompCode As Integer = 0, sBranCode As Integer = 0
    ''' <summary>
    ''' sEdtdateAlow starts at 1 and only InitUser changes it, collapsing the user's edtdatealow to
    ''' 0 or 1. For example, a stored 5 becomes 1, and 0, a negative number or non-numeric text
    ''' becomes 0.
    ''' </summary>
    Public sEdtdateAlow As Integer = 1, sReportLimitDays As Integer = 0, sBDateEntry As Integer = 0
    Public sdashboardalow As Integer = 0, srestrictedaccts As Integer = 0
    ''' <summary>
    ''' sDefaModuleId starts as "GL" but InitUser overwrites it with the user's DefaultModule, or
    ''' with an empty string when that column is null.
    ''' </summary>
    Public sMenuid As String, sMenudesc As String, sModuleId As String, sDefaModuleId As String = "GL"
    Public sFormname As String, sFormpara As String, sMenuTag As String
    Public sDLLName As String
    Public sInfno As String = ""
    Public sCompSetup As Integer, sCompId As String, sCompName As String, sCompaddr As String, sCompcity As String, sCompntnno As String, sCompgstno As String, sCompemailid As String, sComptelno As String, sCompfaxno As String, sCompContPerson As String, sCompUrl As String, sCompCountry As String, sCompLocked As Integer, sCompLogo As String, sCompBg As String
    Public sisROChanged As Boolean = False
    Public sPostDate As String = ""
    Public sBranId As String, sAddress As String, sCity As String, sNtnno As String, sGstno As String, sEmailid As String, sTelno As String, sFaxno As String, sContPerson As String, sCountry As String, sBranSetup As Integer
    Public sBranDesc As String
    Public sTranCurr As String, sBaseCurr As String, sDefaExrate As Double
    Public sMobileNo As String, sPrntLogo As Integer, sDispBg As Integer
    Public sUserId As String, sUserpwd As String, sUserName As String, sUserTag As String, sUserType As String, sDefaultModule As String, sSuperUserid As String, sSuperUserpwd As String
    Public sModSales As Integer, sModAccounts As Integer, sModFinancials As Integer, sModInventory As Integer, sModAdmin As Integer
    Public sEditInvRO As Integer, sEditPubRO As Integer, sGLPosting As Integer
    Public sReportDays As Integer = 0, sActReminder As Double, sBranCons As Double
    Public sUserSetup As Integer, sEditPeriod As Integer, sEditVochdate As Integer, sUserstup As Integer
    Public sUserDesg As String, sUserDept As String, sUserDeptDesc As String
    Public sYearId As String, sYearFrom As Date, sYearTo As Date
    ''' <summary>
    ''' sYearToExist is 1 only when the year row has a non-blank yearto, and ChckPerd checks the
    ''' upper bound only in that case.
    ''' </summary>
    Public sYearTag As String, sYearToExist As Integer, sYearAudit As Integer, sYearPosted As Integer, sYearLocked As Integer, sYearSetup As Integer, sYearStup As Integer
    Public sYearPerdExists As Integer
    Public sCashCode As String, sBankCode As String, sPetyCash As String, sServChgs As String, sServIncm As String
    Public sOpenDate As Date, sLastRelDate As Date
    Public sAgePerd1 As Integer, sAgePerd2 As Integer, sAgePerd3 As Integer, sAgePerd4 As Integer
    Public sPnlCode As String, sCommPct As Double, sCommCode As String, sStaxPct As Double, sStaxAmnt As Double
    Public sMediaManager As String, sCustCtrl As String, sIncmCode As String, sNewspCtrl As String, sVendCtrl As String, sMediaCost As String
    Public siTaxPct As Double
    Public siTaxcode As String, sAdlecode As String
    Public sPrntHeadA As Integer, sPrntHeadB As Integer
    Public sFindInvno As String
    Public sPcshCode As String
    Public sEnaPnlExc As String, sVextDays As Double, sVisaDays As Double
    Public sTicktIncm As String
    Public sFundCode As String, sIsFundActive As Integer, sFundRate As Double
    Public sPrntSign As Integer, sProjectId As String, sProjectName As String, sProjVersion As String
    Public sRepoName As String, sRepoPara As String, sRepoTitle As String
    Public sVochType As String, sVochDesc As String
    Public slastupDt As Date
    Public sErrMessage As String, sCommParameters As String
    ''' <summary>
    ''' mQuery is scratch text reused by each Init routine. It is private to the module, so callers
    ''' cannot read or reuse it.
    ''' </summary>
    Dim mQuery As String = "", mErr As String = ""
    Public sTodayDate As Date, mdatefm As Date, mdateto As Date, mcalcdate As Date
    Public sLoginDate As Date
    Public mlinkvochno As String
    ''' <summary>
    ''' None of these format strings has a value until InitSetup assigns them.
    ''' </summary>
    Public sDtFormat, sDtFormatMMM, sDtFmtSaveTm, sDtFmtSave, sTimeFmt, sDtMask, sDtEmpty, sDtBlank, sDtString, sDtQuery As String
    Public sAuthPwd As Boolean
    Public sIsErrors As Double
    Public sErrMsg, sStartupPath, mstrPass As String
    ''' <summary>
    ''' dtbranches holds every branch sorted by description, and InitSetup sets snoofbranches to its
    ''' row count.
    ''' </summary>
    Public dtbranches As DataTable
    Public sDTDefaultFMT, sdtqueryiso, sPickDate As String
    Public sSmtpAddress As String, semailfrom As String, spassword As String, scompnameprint As String
    Public sDocPath As String

    Public sAcctPwd As String = ""
    Public sLoginOk As Boolean = False
    Public sSystChck As String = ""
    Public sisCallObj As Boolean = False
    Public snoofbranches As Integer = 0, sbranlist As String = ""

    Public sFindAutoRefr As Boolean = False

    Public SelectPickDate As Boolean = False

    Public sComponentPath As String = ""

    ''' <summary>
    ''' The spaces on both sides let this fragment be spliced directly after "select" in a query.
    ''' </summary>
    Public sTopFindNumbers As String = " top 100 "
    Public sdocs_attachments As Integer = 0
    Public shelpwindow_autorefr As Integer = 0

    Public sSperCode As String = ""
    Public sSalesPers As Integer = 0


    Public sFindVochType As String = "", sFindVochNo As String = ""

    ''' <summary>
    ''' Entry point for loading the session, to be called after Para2Var. The order of steps
    ''' matters, because scompnameprint copies the company name that InitComp has just loaded.
    ''' </summary>
    Public Sub InitSetup()
        ' The tag is "tmprep" followed by the machine name with spaces, hyphens, dots and commas
        ' removed. For example, a machine named "ACC-PC 01" gives "tmprepACCPC01".
        sUserTag = "tmprep" & My.Computer.Name
        sUserTag = Replace(sUserTag, " ", "")
        sUserTag = Replace(sUserTag, "-", "")
        sUserTag = Replace(sUserTag, ".", "")
        sUserTag = Replace(sUserTag, ",", "")
        sUserTag = Trim(sUserTag)

        sDtFormat = "dd/MM/yyyy"
        sDtFormatMMM = "dd/MMM/yyyy"
        sDtFmtSaveTm = "yyyy/MM/dd HH:mm"
        sTimeFmt = "HH:mm"
        sDtFmtSave = "yyyy/MM/dd"
        sDtMask = "##/##/####"
        sDtEmpty = "__/__/____"
        sDtBlank = "  /  /    "
        sDtQuery = "yyyy/MM/dd"
        sDtString = "YYYYMMDD"
        sDTDefaultFMT = "dd/MMM/yyyy"
        sdtqueryiso = "yyyyMMdd"
        sSuperUserid = "SUPERADMIN"
        sSuperUserpwd = "<SUPER_USER_PASSWORD>"
        ' The working date fields start at the current date and time. Later code can narrow them.
        mdatefm = Now
        mdateto = Now
        mcalcdate = Now
        sTodayDate = Now
        ' The startup path is the process's current working directory, trimmed, and both the
        ' component and document folders are built from it.
        sStartupPath = Trim(My.Computer.FileSystem.CurrentDirectory)
        sComponentPath = ""


        ' componentpath comes from the first adsetup row whatever its branch. When it is null or
        ' blank, the path falls back to the startup path plus "\components", so a startup path of
        ' C:\App gives C:\App\components.
        Dim dt As DataTable = getdata(DBFunctions.dsnCompType, DBFunctions.dsnCompStr, "select * from adsetup")
        If (dt.Rows.Count > 0) Then
            If (IsDBNull(dt.Rows(0).Item("componentpath"))) Then
            Else
                sComponentPath = Trim(dt.Rows(0).Item("componentpath"))
            End If
        End If
        If (Len(Trim(sComponentPath)) <= 0) Then
            sComponentPath = sStartupPath & "\components"
        End If
        InitComp()

        ' The branch list is loaded for all branches, not only the current one.
        dtbranches = getdata(DBFunctions.dsnCompType, DBFunctions.dsnCompStr, "select * from adbranches order by brandesc")
        snoofbranches = dtbranches.Rows.Count

        scompnameprint = sCompName
        InitBranch()


        ' InitUser, InitYear, InitStup and InitPosting each run their own query. InitStup
        ' recomputes sComponentPath in the same way as above.
        InitUser()
        InitYear()
        InitStup()
        InitPosting()


    End Sub

    ''' <summary>
    ''' Only the fields listed below are cleared first. sUserSetup, sReportDays, sReportLimitDays,
    ''' sdashboardalow, srestrictedaccts and sEdtdateAlow keep their earlier values when no user row
    ''' is found or the column is null.
    ''' </summary>
    Public Sub InitUser()
        sUserpwd = ""
        sUserName = ""
        sUserType = ""
        sDefaultModule = ""
        sActReminder = 0
        sBranCons = 0
        sEditPeriod = 0
        sEditVochdate = 0

        ' Single quotes in the user id are doubled before it is placed in the literal, so an id of
        ' a'b is sent as 'a''b'.
        Dim dt As DataTable = getdata(DBFunctions.dsnCompType, DBFunctions.dsnCompStr, "Select * from adusers where userid='" & Replace(sUserId, "'", "''") & "' ")
        If (dt.Rows.Count > 0) Then
            sUserSetup = 1
            sUserpwd = IIf(IsDBNull(dt.Rows(0).Item("userpwd")), "", dt.Rows(0).Item("userpwd"))
            sUserName = IIf(IsDBNull(dt.Rows(0).Item("username")), "", dt.Rows(0).Item("username"))
            ' A null usertype is treated as "O".
            sUserType = IIf(IsDBNull(dt.Rows(0).Item("usertype")), "O", dt.Rows(0).Item("usertype"))
            sDefaModuleId = IIf(IsDBNull(dt.Rows(0).Item("DefaultModule")), "", dt.Rows(0).Item("DefaultModule"))

            If (IsDBNull(dt.Rows(0).Item("ReportDays"))) Then
            Else
                ' Val turns non-numeric text into 0, so the stored value always yields a number.
                sReportDays = IIf(IsDBNull(dt.Rows(0).Item("ReportDays")), 0, Val(dt.Rows(0).Item("ReportDays")))
            End If

            If (IsDBNull(dt.Rows(0).Item("edtdatealow"))) Then
            Else
                If (Val(dt.Rows(0).Item("edtdatealow")) <= 0) Then
                    sEdtdateAlow = 0
                Else
                    sEdtdateAlow = 1
                End If
            End If
            If (IsDBNull(dt.Rows(0).Item("reportLimitDays"))) Then
            Else
                sReportLimitDays = IIf(IsDBNull(dt.Rows(0).Item("reportLimitDays")), 0, Val(dt.Rows(0).Item("reportLimitDays")))
            End If

            If (IsDBNull(dt.Rows(0).Item("dashboardalow"))) Then
            Else
                sdashboardalow = Val(dt.Rows(0).Item("dashboardalow"))
            End If


            If (IsDBNull(dt.Rows(0).Item("restrictedaccts"))) Then
            Else
                srestrictedaccts = Val(dt.Rows(0).Item("restrictedaccts"))
            End If

        End If
    End Sub

    ''' <summary>
    ''' The company row is looked up by the numeric sCompCode. When there is no match, sCompSetup
    ''' stays 0 and the id and name stay empty.
    ''' </summary>
    Public Sub InitComp()
        sCompId = ""
        sCompName = ""
        sCompSetup = 0

        mQuery = "Select * from adcompany where compcode=" & sCompCode & " "
        Dim dt As DataTable = getdata(DBFunctions.dsnCompType, DBFunctions.dsnCompStr, mQuery)
        If (dt.Rows.Count > 0) Then
            sCompSetup = 1
            sCompId = IIf(IsDBNull(dt.Rows(0).Item("compid")), "", dt.Rows(0).Item("compid"))
            sCompName = Trim(IIf(IsDBNull(dt.Rows(0).Item("compname")), "", dt.Rows(0).Item("compname")))
        End If

    End Sub


    ''' <summary>
    ''' Only brandesc is read from the branch row. sBranId is cleared here and is not filled again.
    ''' </summary>
    Public Sub InitBranch()
        sBranId = ""
        sBranDesc = ""
        sBranSetup = 0


        mQuery = "Select * from adbranches where brancode=" & sBranCode & " "
        Dim dt As DataTable = getdata(DBFunctions.dsnCompType, DBFunctions.dsnCompStr, mQuery)
        If (dt.Rows.Count > 0) Then
            sBranSetup = 1

            sBranDesc = Trim(IIf(IsDBNull(dt.Rows(0).Item("brandesc")), "", dt.Rows(0).Item("brandesc")))

        End If

    End Sub

    ''' <summary>
    ''' postdate is kept as trimmed text rather than a Date. It is empty when the branch has no
    ''' posting row or the column is null.
    ''' </summary>
    Public Sub InitPosting()
        sPostDate = ""
        mQuery = "Select * from adposting where brancode=" & sBranCode & " "
        Dim dt As DataTable = getdata(DBFunctions.dsnCompType, DBFunctions.dsnCompStr, mQuery)
        If (dt.Rows.Count > 0) Then
            sPostDate = Trim(IIf(IsDBNull(dt.Rows(0).Item("postdate")), "", dt.Rows(0).Item("postdate")))
        End If

    End Sub
    ''' <summary>
    ''' Both bounds default to today. Formatting with sDtQuery and assigning the result back to a
    ''' Date drops the time part, so the bounds hold midnight values.
    ''' </summary>
    Public Sub InitYear()
        sYearFrom = Format(Now, sDtQuery)
        sYearTo = Format(Now, sDtQuery)
        sYearTag = ""
        sYearLocked = 0
        sYearPosted = 0
        sYearToExist = 0
        sYearSetup = 0


        mQuery = "Select * from adyears where yearid='" & Replace(sYearId, "'", "''") & "' "
        Dim dt As DataTable = getdata(DBFunctions.dsnCompType, DBFunctions.dsnCompStr, mQuery)
        If (dt.Rows.Count > 0) Then
            sYearSetup = 1
            ' sYearId is replaced with the stored row's own spelling of the id.
            sYearId = IIf(IsDBNull(dt.Rows(0).Item("Yearid")), "", dt.Rows(0).Item("Yearid"))
            sYearFrom = IIf(IsDBNull(dt.Rows(0).Item("yearfrom")), Format(Now, sDtQuery), Format(dt.Rows(0).Item("yearfrom"), sDtQuery))
            sYearTo = IIf(IsDBNull(dt.Rows(0).Item("yearto")), Format(Now, sDtQuery), Format(dt.Rows(0).Item("yearto"), sDtQuery))
            sYearTag = IIf(IsDBNull(dt.Rows(0).Item("yeartag")), "", dt.Rows(0).Item("yeartag"))

            If (IsDBNull(dt.Rows(0).Item("yearto"))) Then
                sYearToExist = 0
            Else
                ' A yearto that converts to blank text is treated as missing, just like a null.
                If (Len(Trim(dt.Rows(0).Item("yearto"))) <= 0) Then
                    sYearToExist = 0
                Else
                    sYearToExist = 1
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Reads the current branch's adsetup row. The cash, bank and commission codes and both flags
    ''' are reset first. The FTP and web fields are assigned only when non-null, so otherwise they
    ''' keep whatever value they already had.
    ''' </summary>
    Public Sub InitStup()
        sCashCode = ""
        sBankCode = ""
        slastupDt = Now
        sCommCode = ""

        sdocs_attachments = 0
        shelpwindow_autorefr = 0


        Dim dt As DataTable = getdata(DBFunctions.dsnCompType, DBFunctions.dsnCompStr, "Select * from adsetup where brancode=" & sBranCode & "")
        If (dt.Rows.Count > 0) Then
            sCashCode = Trim(IIf(IsDBNull(dt.Rows(0).Item("cashcode")), "", dt.Rows(0).Item("cashcode")))
            sBankCode = Trim(IIf(IsDBNull(dt.Rows(0).Item("bankcode")), "", dt.Rows(0).Item("bankcode")))
            If (IsDBNull(dt.Rows(0).Item("CommCode"))) Then
            Else
                sCommCode = Trim(dt.Rows(0).Item("CommCode"))
            End If

            If (IsDBNull(dt.Rows(0).Item("FTP_HostName_Docs"))) Then
            Else
                MFTP_HostName_Docs = Trim(dt.Rows(0).Item("FTP_HostName_Docs"))
            End If

            If (IsDBNull(dt.Rows(0).Item("FTP_UserName_Docs"))) Then
            Else
                MFTP_UserName_Docs = Trim(dt.Rows(0).Item("FTP_UserName_Docs"))
            End If

            If (IsDBNull(dt.Rows(0).Item("FTP_Password_Docs"))) Then
            Else
                MFTP_Password_Docs = Trim(dt.Rows(0).Item("FTP_Password_Docs"))
            End If


            If (IsDBNull(dt.Rows(0).Item("Web_URL_Docs"))) Then
            Else
                MWeb_URL_Docs = Trim(dt.Rows(0).Item("Web_URL_Docs"))
            End If

            If (IsDBNull(dt.Rows(0).Item("FTP_HostName_items"))) Then
            Else
                MFTP_HostName_items = Trim(dt.Rows(0).Item("FTP_HostName_items"))
            End If

            If (IsDBNull(dt.Rows(0).Item("FTP_UserName_items"))) Then
            Else
                MFTP_UserName_items = Trim(dt.Rows(0).Item("FTP_UserName_items"))
            End If

            If (IsDBNull(dt.Rows(0).Item("FTP_Password_items"))) Then
            Else
                MFTP_Password_items = Trim(dt.Rows(0).Item("FTP_Password_items"))
            End If


            If (IsDBNull(dt.Rows(0).Item("Web_URL_Items"))) Then
            Else
                MWeb_URL_Items = Trim(dt.Rows(0).Item("Web_URL_Items"))
            End If

            If (IsDBNull(dt.Rows(0).Item("docs_attachments"))) Then
            Else
                sdocs_attachments = Val(dt.Rows(0).Item("docs_attachments"))
            End If

            If (IsDBNull(dt.Rows(0).Item("helpwindow_autorefr"))) Then
            Else
                shelpwindow_autorefr = Val(dt.Rows(0).Item("helpwindow_autorefr"))
            End If
        End If
        sFindAutoRefr = False
        ' Any helpwindow_autorefr of 1 or more turns auto-refresh on. For example, 2 gives True,
        ' while 0 or a null column gives False.
        If (shelpwindow_autorefr >= 1) Then
            sFindAutoRefr = True
        End If

        ' Like InitSetup, this reads componentpath from the first adsetup row of any branch, not
        ' from the branch row loaded above.
        sComponentPath = ""
        dt = getdata(DBFunctions.dsnCompType, DBFunctions.dsnCompStr, "Select * from adsetup ")
        If (dt.Rows.Count > 0) Then
            If (IsDBNull(dt.Rows(0).Item("componentpath"))) Then
            Else
                sComponentPath = Trim(dt.Rows(0).Item("componentpath"))
            End If
        End If
        If (Len(Trim(sComponentPath)) <= 0) Then
            sComponentPath = sStartupPath & "\components"
        End If

        ' sDocPath is always rebuilt under the startup path. No setup column affects it.
        sDocPath = sStartupPath & "\documents"
    End Sub


    ''' <summary>
    ''' Clears the connection details, codes and form fields, then takes each value from between its
    ''' opening and closing tags using GetElement. For example,
    ''' "&lt;CID&gt;3&lt;/CID&gt;&lt;BID&gt;7&lt;/BID&gt;" gives sCompCode 3 and sBranCode 7, and
    ''' non-numeric text in either tag gives 0 through Val. sAccess is reset to "11111" and then
    ''' replaced by whatever GetElement returns for ACCESS.
    ''' </summary>
    Public Sub Para2Var(ByVal s_formtag As Object)
        DBFunctions.dsnCompType = ""
        DBFunctions.dsnCompStr = ""
        sCompCode = 0
        sBranCode = 0
        sUserId = ""

        sMenudesc = ""
        sFormname = ""
        sFormpara = ""
        sYearId = ""
        sAccess = "11111"
        sLinkDoc = ""

        ' The connection type and string must be set here before any Init routine runs, because
        ' every query reads them.
        DBFunctions.dsnCompType = GetElement(s_formtag, "<CTYPE>", "</CTYPE>")
        DBFunctions.dsnCompStr = GetElement(s_formtag, "<CSTR>", "</CSTR>")

        sCompCode = Val(GetElement(s_formtag, "<CID>", "</CID>"))

        sBranCode = Val(GetElement(s_formtag, "<BID>", "</BID>"))

        sUserId = GetElement(s_formtag, "<UID>", "</UID>")

        sMenudesc = GetElement(s_formtag, "<MDES>", "</MDES>")

        sFormname = GetElement(s_formtag, "<FNAM>", "</FNAM>")

        sFormpara = GetElement(s_formtag, "<FPAR>", "</FPAR>")

        sYearId = GetElement(s_formtag, "<YID>", "</YID>")

        sAccess = GetElement(s_formtag, "<ACCESS>", "</ACCESS>")

        sLinkDoc = GetElement(s_formtag, "<LINKDOC>", "</LINKDOC>")

        sYearTag = ""
        ' The year tag from the parameter string stands until InitYear overwrites it from the year
        ' row.
        sYearTag = GetElement(s_formtag, "<YTAG>", "</YTAG>")

    End Sub

    ''' <summary>
    ''' Returns True when entrdate falls inside the loaded financial year. The lower bound is
    ''' inclusive and compares the full entrdate, time included, against the midnight sYearFrom, so
    ''' any time on the first day passes.
    ''' </summary>
    Public Function ChckPerd(ByVal entrdate As Date) As Boolean

        ChckPerd = True
        If (ChckPerd = True) Then
            If (entrdate >= sYearFrom) Then
                ChckPerd = True
            Else
                ChckPerd = False
            End If
        End If
        ' The upper bound is inclusive and is checked only when the year row has a non-blank
        ' yearto. For a year from 01/07/2023 to 30/06/2024, 30/06/2024 returns True and
        ' 01/07/2024 returns False.
        If (ChckPerd = True And sYearToExist >= 1) Then
            ' Taking .Date strips the time, so an entry at 23:59 on the last day still passes.
            If (entrdate.Date > sYearTo) Then
                ChckPerd = False
            Else
                ChckPerd = True
            End If
        End If
    End Function

End Module
