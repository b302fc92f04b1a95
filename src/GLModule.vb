''' <summary>
''' Builds SQL text for the general-ledger tables and runs it through getdata with the shared
''' dsnCompType and dsnCompStr connection values, returning account lookup tables, account balances
''' or the next voucher number. Voucher numbers are eight digits: a yyMM prefix from the voucher
''' date plus a four-digit sequence, found by taking the month's highest number and adding one.
''' Balances net signed gltran amounts and skip cancelled rows, with GetAcctBal also adding opening
''' amounts from glaccts. Text values are placed into the SQL after doubling any single quotes.
''' </summary>
Module GLModule
    ''' <summary>
    ''' Shared query buffer that GetCtrlAccounts and GetGLBalance overwrite on each call.
    ''' </summary>
    Dim mQuery As String
    Dim mstrPass As String
    Dim mvochtype As String
    Dim mvochno As String
    Public Function ChckGLVno(ByVal mvochdate As Object, ByVal mvochtype As Object, mbrancode As Object) As String
        Dim mSql As String = "select max(vochno) as MaxVochno "
        ' The sYearTag suffix makes this overload read a year-specific voucher table, while the
        ' two-argument overload reads plain glmast.
        mSql &= "from glmast" & sYearTag & " "
        mSql &= "where vochtype='" & Replace(Convert.ToString(mvochtype), "'", "''") & "' and brancode=@brancode "
        ' Only vouchers whose first four characters match the date's yyMM are counted, so March
        ' 2024 compares against "2403".
        mSql &= "and left(vochno,4)='" & Format(mvochdate, "yyMM") & "' "
        Dim mRs As DataTable = getdata(dsnCompType, dsnCompStr, mSql, New MySql.Data.MySqlClient.MySqlParameter("@brancode", mbrancode))
        If mRs.Rows.Count > 0 Then
            If IsDBNull(mRs.Rows(0).Item("MaxVochno")) Then
                ' A NULL maximum means no voucher of this type exists yet in the month, so the
                ' sequence starts at 0001, e.g. "24030001".
                Return Format(mvochdate, "yyMM") & "0001"
            Else
                ' Val turns the whole eight-digit number into a value, so "24030017" becomes
                ' 24030017, plus one gives 24030018, padded back to eight digits.
                Return Format(Val(mRs.Rows(0).Item("maxvochno")) + 1, "00000000")
            End If
        Else
            Return Format(mvochdate, "yyMM") & "0001"
        End If
    End Function

    Public Function GetLevels() As DataTable
        ' Returns only accounts with ctrldetl=1 that are not cancelled, sorted by description.
        Return getdata(dsnCompType, dsnCompStr, "select acctcode,acctdesc from glaccts where ctrldetl=1 and (iscancel is null or iscancel<=0) order by acctdesc")
    End Function
    Public Function GetAcctGroup() As DataTable
        Return getdata(dsnCompType, dsnCompStr, "select acctgroup from glacctgroup order by acctgroup")
    End Function
    Public Function GetAcctType() As DataTable
        Return getdata(dsnCompType, dsnCompStr, "select AcctType from glAcctType order by accttype")
    End Function
    Public Function GetCtrlAccounts(ByVal ctrlcode) As DataTable
        ' A non-blank code matches on the first two characters of acctcode, and a blank code
        ' returns every ctrldetl=1 account; neither case filters out cancelled accounts.
        If Len(Trim(ctrlcode)) > 0 Then
            mQuery = "select acctdesc,acctcode from glaccts where ctrldetl=1 and left(acctcode,2)='" & Replace(Convert.ToString(ctrlcode), "'", "''") & "' order by acctdesc"
        Else
            mQuery = "select acctdesc,acctcode from glaccts where ctrldetl=1 order by acctdesc"
        End If
        Return getdata(dsnCompType, dsnCompStr, mQuery)
    End Function
    ''' <summary>
    ''' Adds each account's opening amount to its net transactions, with debits counted as positive
    ''' and credits as negative. For example, an opening amount of 100, debits of 50 and credits of
    ''' 30 give 120.
    ''' </summary>
    Public Function GetAcctBal(m_acctcode As String, m_excldoc As String) As Decimal
        Dim mSql As String = ""
        mSql = "select sum(dt.closamnt) as closamnt "
        mSql &= "from ("
        mSql &= "select a.acctcode,a.acctdesc,a.openamnt as closamnt "
        mSql &= "from glaccts a "
        mSql &= "where (a.iscancel is null or a.iscancel<=0) "
        If Len(Trim(m_acctcode)) <> 0 Then
            ' BETWEEN with the same bound on both sides acts as an equality test; a blank code
            ' leaves the filter off, so all accounts are summed.
            mSql &= "and a.acctcode between '" & Replace(m_acctcode, "'", "''") & "' and '" & Replace(m_acctcode, "'", "''") & "' "
        End If
        mSql &= "union all "
        mSql &= "select a.acctcode,b.acctdesc,"
        mSql &= "sum(a.amount*case a.drcrtype when 'D' then 1 else -1 end) "
        mSql &= "from gltran a "
        mSql &= "left join glaccts b on b.acctcode=a.acctcode "
        mSql &= "where (a.iscancel is null or a.iscancel<=0) "
        If Len(Trim(m_acctcode)) <> 0 Then
            mSql &= "and a.acctcode between '" & Replace(m_acctcode, "'", "''") & "' and '" & Replace(m_acctcode, "'", "''") & "' "
        End If
        If Len(Trim(m_excldoc)) <> 0 Then
            ' The exclusion compares against vochtype joined to vochno, e.g. "JV" and "24030001"
            ' give "JV24030001", and the whole argument is one quoted literal.
            mSql &= "and a.vochtype+a.vochno not in('" & Replace(m_excldoc, "'", "''") & "') "
        End If
        mSql &= "group by a.acctcode,b.acctdesc "
        mSql &= ") dt "
        Dim mrs As DataTable = getdata(dsnCompType, dsnCompStr, mSql)
        If mrs.Rows.Count > 0 Then
            ' SUM yields NULL when no rows match, which is returned as 0.
            If IsDBNull(mrs.Rows(0).Item("closamnt")) Then
                Return 0
            Else
                Return Val(mrs.Rows(0).Item("closamnt"))
            End If
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Unlike GetAcctBal, this uses the stored drcrsign multiplier, treats NULL amounts as 0 and
    ''' ignores opening amounts.
    ''' </summary>
    Public Function GetGLBalance(ByVal m_glcode) As Double
        GetGLBalance = 0
        mQuery = "select sum(dt.closamnt) as closamnt "
        mQuery = mQuery & "from ("
        mQuery = mQuery & "select a.acctcode,b.acctdesc,"
        mQuery = mQuery & "sum(isnull(a.amount,0)*a.drcrsign) as closamnt "
        mQuery = mQuery & "from gltran a "
        mQuery = mQuery & "left join glaccts b on b.acctcode=a.acctcode "
        mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and a.acctcode='" & Replace(Convert.ToString(m_glcode), "'", "''") & "' "
        mQuery = mQuery & "group by a.acctcode,b.acctdesc "
        mQuery = mQuery & ") dt "
        Dim mRs As DataTable = getdata(dsnCompType, dsnCompStr, mQuery)
        If mRs.Rows.Count > 0 Then
            If IsDBNull(mRs.Rows(0).Item("closamnt")) Then
                ' Leaving early returns the 0 assigned at the start.
                Exit Function
            Else
                GetGLBalance = Val(mRs.Rows(0).Item("closamnt"))
            End If
        Else
            Exit Function
        End If
    End Function

    ''' <summary>
    ''' This overload has no branch filter and returns "00000000" when the query yields no rows.
    ''' </summary>
    Public Function ChckGLVno(ByVal mvochdate As Object, ByVal mvochtype As Object) As String
        Dim mSql As String = "select max(vochno) as MaxVochno "
        mSql = mSql & "from glmast "
        mSql = mSql & "where vochtype='" & Replace(Convert.ToString(mvochtype), "'", "''") & "' "
        mSql = mSql & "and left(vochno,4)='" & Format(mvochdate, "yyMM") & "' "
        Dim mRs As DataTable = getdata(dsnCompType, dsnCompStr, mSql)
        If mRs.Rows.Count > 0 Then
            If IsDBNull(mRs.Rows(0).Item("MaxVochno")) Then
                Return Format(mvochdate, "yyMM") & "0001"
            Else
                Return Format(Val(mRs.Rows(0).Item("maxvochno")) + 1, "00000000")
            End If
        Else
            Return "00000000"
        End If
    End Function
End Module
