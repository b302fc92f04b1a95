''' <summary>
''' Builds the lookup for a "find" picker from a lookup key and reports what the user picked.
''' HelpShow uppercases the key and resets the module-level sHelp fields. Its Select Case then fills
''' them with a caption, column widths and a SQL text (sHelpRSet) for that key. When sHelpExst ends
''' up True it opens FindWind modally. Because sHelpSele is cleared before any dialog opens, only
''' code running while a dialog is open can set it. Afterwards HelpShow returns sHelpText when
''' sHelpSele is True, otherwise the possibly cleared currValu, so every call depends on this fixed
''' order: reset, fill, show, read.
''' </summary>
Module HelpModule
    '' Common Find Window
    Public sHelpSele As Boolean
    ''' <summary>
    ''' Set True by every case that wants the generic FindWind dialog. It stays False for VOCHNO and
    ''' for any key not listed, and then no FindWind is opened.
    ''' </summary>
    Public sHelpExst As Boolean
    ''' <summary>
    ''' The picked value that HelpShow returns, but only when sHelpSele is True after the dialogs
    ''' close. HelpShow resets it to an empty string first, so a value from an earlier call cannot
    ''' leak into this one.
    ''' </summary>
    Public sHelpText As String
    ''' <summary>
    ''' Declared without a type, so it is an Object. It first holds the uppercased key, and each
    ''' listed case replaces it with a caption such as "Find : Units".
    ''' </summary>
    Public sHelpCapt
    ''' <summary>
    ''' The complete SQL text for the current key. Each case builds it from sHelpQuery, the two
    ''' conditions, optional grouping and sHelpOrder.
    ''' </summary>
    Public sHelpRSet
    Public sshelptext
    ''' <summary>
    ''' Comma-separated column widths, each ending in a comma. Most keys use "20,60,", which has two
    ''' entries for two selected columns. SALES_REFNO uses four entries for its four columns.
    ''' </summary>
    Public sHelpColWidth As String
    ''' <summary>
    ''' Index of a column in the selected row. Every case sets it to 0, and sHelpDescCol to 1.
    ''' </summary>
    Public sHelpCol As Int32
    Public sHelpDescCol As Int32
    ''' <summary>
    ''' The select and from part of the query, without its filters. For the document lookups it is
    ''' built up over several lines.
    ''' </summary>
    Public sHelpQuery As String
    ''' <summary>
    ''' Main filter text. It always ends in a space so the next piece can be appended without
    ''' running words together.
    ''' </summary>
    Public sHelpCond1 As String
    Public sHelpCond2 As String
    ''' <summary>
    ''' Extra text placed after the where clause and before order by. The document lookups put their
    ''' group by here, because SQL requires GROUP BY to follow WHERE.
    ''' </summary>
    Public sHelpQuery2 As String
    Public sHelpOrder As String
    ''' <summary>
    ''' Object copy of the currValu argument. It is taken before several cases overwrite currValu,
    ''' so the original stays readable; the VOCHNO case reads it.
    ''' </summary>
    Public sHelpCurrValu
    Public sHelpColName As String
    ''' <summary>
    ''' Copy of the retuCol argument, kept unchanged for the rest of the call.
    ''' </summary>
    Public sHelpRetuCol As String
    '' End of common helpwindw

    Public Function HelpShow(ByVal memVar As String,
                             ByVal progName As String,
                             ByVal currValu As String,
                             ByVal retuCol As String,
                             ByVal currBranCode As Int32,
                             Optional oCol As String = "") As String
        ' memVar is passed ByVal, so the uppercasing only changes the local copy. It makes the
        ' Select Case match regardless of case: "unitcode" becomes "UNITCODE".
        memVar = UCase(memVar)
        progName = UCase(progName)
        ' These resets must run before the Select Case. The cases then fill the fields from a
        ' known state, and a call with an unlisted key leaves sHelpExst False and sHelpSele False,
        ' so HelpShow just returns currValu unchanged.
        sHelpSele = False
        sHelpText = ""
        sHelpExst = False
        sHelpCapt = memVar
        sHelpRSet = ""
        ' Saved before the cases run, because the document cases later set currValu to an empty
        ' string.
        sHelpCurrValu = currValu
        sHelpCol = 0
        sHelpRetuCol = retuCol
        sHelpCond1 = ""
        sHelpCond2 = ""
        sHelpQuery2 = ""
        ' A blank or all-space oCol is replaced by the global sBranCode.
        If Len(Trim(oCol)) <= 0 Then
            oCol = sBranCode
        End If

        ' There is no Case Else. An unknown key therefore skips the dialog and returns the
        ' currValu it was given.
        Select Case memVar
            Case "REFERENCE"
                sHelpCapt = "Find : References"
                sHelpExst = True
                sHelpColWidth = "20,60,"
                sHelpCol = 0
                sHelpDescCol = 1
                ' Here the code column comes first and the description second. The width list
                ' "20,60," follows that order.
                sHelpQuery = "select refcode,refdesc from glref "
                sHelpCond1 = "(iscancel is null or iscancel<=0) "
                sHelpCond2 = ""
                sHelpOrder = "refdesc"
                'Set SearchOrder & Select Order
                sHelpColName = "refdesc"
                ' For this key the text becomes "select refcode,refdesc from glref where (iscancel
                ' is null or iscancel<=0)   order by refdesc". The extra spaces from the empty
                ' sHelpCond2 do no harm in SQL.
                sHelpRSet = sHelpQuery & "where " & sHelpCond1 & " " & sHelpCond2 & " order by " & sHelpOrder

            Case "PROJCODE"
                sHelpCapt = "Find : Projects"
                sHelpExst = True
                sHelpColWidth = "20,60,"
                sHelpCol = 0
                sHelpDescCol = 1
                ' Unlike REFERENCE, this select puts the description (projdesc) first and the code
                ' second, so column 0 holds projdesc.
                sHelpQuery = "select projdesc,projcode from glprojects "
                sHelpCond1 = "(iscancel is null or iscancel<=0) "
                sHelpCond2 = ""
                sHelpOrder = "projdesc"
                'Set SearchOrder & Select Order
                sHelpColName = "projdesc"
                sHelpRSet = sHelpQuery & "where " & sHelpCond1 & " " & sHelpCond2 & " order by " & sHelpOrder

            Case "WMS_GRNNO"
                sHelpCapt = "Find : GRN Number"
                sHelpExst = True
                sHelpColWidth = "20,60,"
                sHelpCol = 0
                sHelpDescCol = 1
                ' Voucher header rows are joined to the account table to show the counterparty
                ' name. The left join keeps a voucher even when no matching account row exists, in
                ' which case Vendor comes back null.
                sHelpQuery = "select a.vochno as RefNo,a.vochdate as RefDate,c.acctdesc as Vendor "
                ' The table name is glmast with sYearTag appended, so the query reads the table
                ' set named by that tag. The same suffix is used on glaccts, ictran, glcontrols,
                ' icdept and icloca below.
                sHelpQuery = sHelpQuery & "from (glmast" & sYearTag & " a "
                sHelpQuery = sHelpQuery & "left join glaccts" & sYearTag & " c on c.acctcode=a.corrcode and c.brancode=a.brancode) "
                sHelpQuery2 = ""
                ' currBranCode is an Int32 and is joined without quotes, giving a numeric
                ' comparison: branch 3 gives "a.brancode=3 ".
                sHelpCond1 = "(a.iscancel is null or a.iscancel<=0) and a.brancode=" & currBranCode & " "
                sHelpCond1 = sHelpCond1 & "and a.vochtype in('PUR') "
                sHelpCond2 = ""
                sHelpOrder = "a.vochno"
                'Set SearchOrder & Select Order
                sHelpColName = "a.vochno"
                sHelpRSet = sHelpQuery
                ' "where" is added only when some condition has non-blank text. This way a case
                ' with empty conditions would not produce a bare "where" followed directly by
                ' "order by".
                If Len(Trim(sHelpCond1)) <> 0 Or Len(Trim(sHelpCond2)) <> 0 Then
                    sHelpRSet = sHelpRSet & " where " & sHelpCond1 & " " & sHelpCond2
                End If
                ' Results are sorted by voucher number descending, so the largest number comes
                ' first. The empty sHelpQuery2 only adds spaces here.
                sHelpRSet = sHelpRSet & " " & sHelpQuery2 & " order by " & sHelpOrder & " desc "
                ' Clearing currValu means that a cancelled dialog returns an empty string, not the
                ' value the caller passed in.
                currValu = ""

            Case "WMS_INVNO"
                sHelpCapt = "Find : Inv Number"
                sHelpExst = True
                sHelpColWidth = "20,60,"
                sHelpCol = 0
                sHelpDescCol = 1
                sHelpQuery = "select a.vochno as RefNo,a.vochdate as RefDate,c.acctdesc as Customer "
                sHelpQuery = sHelpQuery & "from (glmast" & sYearTag & " a "
                sHelpQuery = sHelpQuery & "left join glaccts" & sYearTag & " c on c.acctcode=a.corrcode and c.brancode=a.brancode) "
                sHelpQuery2 = ""
                sHelpCond1 = "(a.iscancel is null or a.iscancel<=0) and a.brancode=" & currBranCode & " "
                ' The same query shape as WMS_GRNNO, but it filters on voucher type 'CSL' and
                ' labels the third column Customer.
                sHelpCond1 = sHelpCond1 & "and a.vochtype in('CSL') "
                sHelpCond2 = ""
                sHelpOrder = "a.vochno"
                'Set SearchOrder & Select Order
                sHelpColName = "a.vochno"
                sHelpRSet = sHelpQuery
                If Len(Trim(sHelpCond1)) <> 0 Or Len(Trim(sHelpCond2)) <> 0 Then
                    sHelpRSet = sHelpRSet & " where " & sHelpCond1 & " " & sHelpCond2
                End If
                sHelpRSet = sHelpRSet & " " & sHelpQuery2 & " order by " & sHelpOrder & " desc "
                currValu = ""

            Case "UNITCODE"
                sHelpCapt = "Find : Units"
                sHelpExst = True
                sHelpColWidth = "20,60,"
                sHelpCol = 0
                sHelpDescCol = 1
                ' As with PROJCODE, the description is selected before the code.
                sHelpQuery = "select unitdesc,unitcode from icunits "
                sHelpCond1 = "(iscancel is null or iscancel<=0) "
                sHelpCond2 = ""
                sHelpOrder = "unitdesc"
                'Set SearchOrder & Select Order
                sHelpColName = "unitdesc"
                sHelpRSet = sHelpQuery & "where " & sHelpCond1 & " " & sHelpCond2 & " order by " & sHelpOrder

            Case "PCTRCODE"
                sHelpCapt = "Find : Profit Centers"
                sHelpExst = True
                sHelpColWidth = "20,60,"
                sHelpCol = 0
                sHelpDescCol = 1
                sHelpQuery = "select pctrcode,pctrdesc from glprofctrs "
                sHelpCond1 = "(iscancel is null or iscancel<=0) "
                sHelpCond2 = ""
                sHelpOrder = "pctrdesc"
                'Set SearchOrder & Select Order
                sHelpColName = "pctrdesc"
                sHelpRSet = sHelpQuery & "where " & sHelpCond1 & " " & sHelpCond2 & " order by " & sHelpOrder

            Case "VOCHNO"
                sHelpCapt = "Find : Document"
                ' sHelpExst stays False, so FindWind is not opened for this key and FindGL is
                ' shown instead. HelpShow returns the picked number when sHelpSele is True by the
                ' time FindGL closes, else an empty string.
                sHelpExst = False
                sHelpColWidth = "20,60,"
                sHelpCol = 0
                sHelpDescCol = 1
                ' InStr returns the 1-based position of sHelpCurrValu inside the list, or 0 if it
                ' is not found. VB treats any nonzero position as True, so a type such as "JV"
                ' found at position 10 opens FindGL, and a type not in the list skips it.
                If InStr("CR,CP,BR,BP,JV,RV,PV,PC,RVC,PVV", sHelpCurrValu) Then
                    With New FindGL
                        .vochtype.Text = sHelpCurrValu
                        ' The Int32 branch code is converted implicitly to text when it is
                        ' assigned to the TextBox.
                        .brancode.Text = currBranCode
                        ' ShowDialog is modal, so HelpShow waits here until FindGL closes and only
                        ' then reaches the sHelpSele check below.
                        .ShowDialog()
                    End With
                End If
                ' currValu is the voucher type here; like the other document lookups, a cancelled
                ' pick returns an empty string instead.
                currValu = ""

            Case "BRANCODE"
                sHelpCapt = "Find : Branches"
                sHelpExst = True
                sHelpColWidth = "20,60,"
                sHelpCol = 0
                sHelpDescCol = 1
                ' Users whose sUserType is "S" or "A" see every branch that is not cancelled.
                ' Other users see only branches linked to their sUserId through aduserbrans, and
                ' this branch of the code applies no iscancel filter.
                If sUserType = "S" Or sUserType = "A" Then
                    sHelpQuery = "select brancode,brandesc from adbranches "
                    sHelpCond1 = "(iscancel is null or iscancel<=0) "
                Else
                    sHelpQuery = "select a.brancode,a.brandesc from adbranches a inner join aduserbrans b on b.brancode=a.brancode "
                    ' Each single quote in the user id is doubled, so the value stays inside one
                    ' SQL string literal: A'B becomes 'A''B'.
                    sHelpCond1 = "b.userid='" & Replace(sUserId, "'", "''") & "' "
                End If
                sHelpCond2 = ""
                ' The rows are sorted by brancode, while sHelpColName names brandesc, so the sort
                ' column and the named column differ for this key.
                sHelpOrder = "brancode"
                'Set SearchOrder & Select Order
                sHelpColName = "brandesc"
                sHelpRSet = sHelpQuery & "where " & sHelpCond1 & " " & sHelpCond2 & " order by " & sHelpOrder

            Case "USERID"
                sHelpCapt = "Find : Users"
                sHelpExst = True
                sHelpColWidth = "20,60,"
                sHelpCol = 0
                sHelpDescCol = 1
                ' Users are listed only when they are neither cancelled nor inactive. A null flag
                ' counts as active, as it does for iscancel.
                sHelpQuery = "select userid,username from adusers "
                sHelpCond1 = "(iscancel is null or iscancel<=0) and (inactive is null or inactive<=0) "
                sHelpCond2 = ""
                sHelpOrder = "userid"
                'Set SearchOrder & Select Order
                sHelpColName = "username"
                sHelpRSet = sHelpQuery & "where " & sHelpCond1 & " " & sHelpCond2 & " order by " & sHelpOrder

            Case "REFNO"
                sHelpCapt = "Find : Reference Documents"
                sHelpExst = True
                sHelpColWidth = "20,60,"
                sHelpCol = 0
                sHelpDescCol = 1
                sHelpQuery = "select vochno,vochdate,remarks from glmast" & sYearTag & " "
                ' In this case currValu is read as a voucher type and quoted with its single
                ' quotes doubled. currValu is not cleared afterwards, so a cancelled pick returns
                ' that voucher type unchanged.
                sHelpCond1 = "(iscancel is null or iscancel<=0) and brancode=" & currBranCode & " and vochtype='" & Replace(currValu, "'", "''") & "' "
                sHelpCond2 = ""
                sHelpOrder = "vochno"
                'Set SearchOrder & Select Order
                sHelpColName = "vochno"
                sHelpRSet = sHelpQuery & "where " & sHelpCond1 & " " & sHelpCond2 & " order by " & sHelpOrder

            Case "HDSKCODE"
                sHelpCapt = "Find : Helpdesk Team "
                sHelpExst = True
                sHelpColWidth = "20,60,"
                sHelpCol = 0
                sHelpDescCol = 1
                sHelpQuery = "select acctcode,acctdesc from glaccts" & sYearTag & " "
                ' Rows are limited to the branch, to accounts that are not cancelled and not
                ' inactive, to ctrldetl equal to 2, and to accttype 'HELPDESK TEAM'. The account
                ' lookups that follow use the same shape and change only the accttype list.
                sHelpCond1 = "(iscancel is null or iscancel<=0) and brancode=" & currBranCode & " and (inactive is null or inactive<=0) and ctrldetl=2 and accttype in('HELPDESK TEAM') "
                sHelpCond2 = ""
                sHelpOrder = "acctdesc"
                'Set SearchOrder & Select Order
                sHelpColName = "acctdesc"
                sHelpRSet = sHelpQuery & "where " & sHelpCond1 & " " & sHelpCond2 & " order by " & sHelpOrder

            Case "EMPCODE"
                sHelpCapt = "Find : Employees "
                sHelpExst = True
                sHelpColWidth = "20,60,"
                sHelpCol = 0
                ' The column indexes and widths are the same as in the other account lookups,
                ' since the select is again acctcode then acctdesc.
                sHelpDescCol = 1
                sHelpQuery = "select acctcode,acctdesc from glaccts" & sYearTag & " "
                sHelpCond1 = "(iscancel is null or iscancel<=0) and brancode=" & currBranCode & " and (inactive is null or inactive<=0) and ctrldetl=2 and accttype in('EMPLOYEES') "
                sHelpCond2 = ""
                sHelpOrder = "acctdesc"
                'Set SearchOrder & Select Order
                sHelpColName = "acctdesc"
                sHelpRSet = sHelpQuery & "where " & sHelpCond1 & " " & sHelpCond2 & " order by " & sHelpOrder

            Case "CTRLCODE"
                sHelpCapt = "Find : G/L Controls "
                sHelpExst = True
                sHelpColWidth = "20,60,"
                sHelpCol = 0
                sHelpDescCol = 1
                ' Unlike the account lookups, there is no branch filter here; only the cancelled
                ' and inactive flags are tested.
                sHelpQuery = "select ctrlcode,ctrldesc from glcontrols" & sYearTag & " "
                sHelpCond1 = "(iscancel is null or iscancel<=0) and (inactive is null or inactive<=0) "
                sHelpCond2 = ""
                sHelpOrder = "ctrldesc"
                'Set SearchOrder & Select Order
                sHelpColName = "ctrldesc"
                sHelpRSet = sHelpQuery & "where " & sHelpCond1 & " " & sHelpCond2 & " order by " & sHelpOrder

            Case "CLASSCODE"
                sHelpCapt = "Find : Assets Classes "
                sHelpExst = True
                sHelpColWidth = "20,60,"
                sHelpCol = 0
                sHelpDescCol = 1
                ' This table has no sYearTag suffix and no branch filter, so every uncancelled
                ' class is listed.
                sHelpQuery = "select classcode,classdesc from amclasses "
                sHelpCond1 = "(iscancel is null or iscancel<=0) "
                sHelpCond2 = ""
                sHelpOrder = "classdesc"
                'Set SearchOrder & Select Order
                sHelpColName = "classdesc"
                sHelpRSet = sHelpQuery & "where " & sHelpCond1 & " " & sHelpCond2 & " order by " & sHelpOrder

            Case "PRTYCODE"
                sHelpCapt = "Find : Parties"
                sHelpExst = True
                sHelpColWidth = "20,60,"
                sHelpCol = 0
                sHelpDescCol = 1
                sHelpQuery = "select acctcode,acctdesc from glaccts" & sYearTag & " "
                ' The in() list accepts either account type, so customers and vendors of the
                ' branch appear together in one list.
                sHelpCond1 = "(iscancel is null or iscancel<=0) and brancode=" & currBranCode & " and (inactive is null or inactive<=0) and ctrldetl=2 and accttype in('CUSTOMERS','VENDORS') "
                sHelpCond2 = ""
                sHelpOrder = "acctdesc"
                'Set SearchOrder & Select Order
                sHelpColName = "acctdesc"
                sHelpRSet = sHelpQuery & "where " & sHelpCond1 & " " & sHelpCond2 & " order by " & sHelpOrder

            Case "CUSTCODE"
                sHelpCapt = "Find : Customers"
                sHelpExst = True
                sHelpColWidth = "20,60,"
                sHelpCol = 0
                sHelpDescCol = 1
                sHelpQuery = "select acctcode,acctdesc from glaccts" & sYearTag & " "
                ' The account lookups differ only in the accttype test. To add a new one, copy a
                ' case and change the key, the caption and the in() list.
                sHelpCond1 = "(iscancel is null or iscancel<=0) and brancode=" & currBranCode & " and (inactive is null or inactive<=0) and ctrldetl=2 and accttype in('CUSTOMERS') "
                sHelpCond2 = ""
                sHelpOrder = "acctdesc"
                'Set SearchOrder & Select Order
                sHelpColName = "acctdesc"
                sHelpRSet = sHelpQuery & "where " & sHelpCond1 & " " & sHelpCond2 & " order by " & sHelpOrder

            Case "VENDCODE"
                sHelpCapt = "Find : Vendors"
                sHelpExst = True
                sHelpColWidth = "20,60,"
                sHelpCol = 0
                sHelpDescCol = 1
                sHelpQuery = "select acctcode,acctdesc from glaccts" & sYearTag & " "
                ' Only accounts of type 'VENDORS' are listed, with the same branch, cancel,
                ' inactive and ctrldetl filters as the other account lookups.
                sHelpCond1 = "(iscancel is null or iscancel<=0) and brancode=" & currBranCode & " and (inactive is null or inactive<=0) and ctrldetl=2 and accttype in('VENDORS') "
                sHelpCond2 = ""
                sHelpOrder = "acctdesc"
                'Set SearchOrder & Select Order
                sHelpColName = "acctdesc"
                sHelpRSet = sHelpQuery & "where " & sHelpCond1 & " " & sHelpCond2 & " order by " & sHelpOrder

            Case "SPERCODE"
                sHelpCapt = "Find : Sales Persons"
                sHelpExst = True
                sHelpColWidth = "20,60,"
                sHelpCol = 0
                sHelpDescCol = 1
                sHelpQuery = "select acctcode,acctdesc from glaccts" & sYearTag & " "
                ' Only accounts of type 'SALES PERSONS' are listed, with the same filters as the
                ' other account lookups.
                sHelpCond1 = "(iscancel is null or iscancel<=0) and brancode=" & currBranCode & " and (inactive is null or inactive<=0) and ctrldetl=2 and accttype in('SALES PERSONS') "
                sHelpCond2 = ""
                sHelpOrder = "acctdesc"
                'Set SearchOrder & Select Order
                sHelpColName = "acctdesc"
                sHelpRSet = sHelpQuery & "where " & sHelpCond1 & " " & sHelpCond2 & " order by " & sHelpOrder

            Case "ACCTCODE"
                sHelpCapt = "Find : Accounts"
                sHelpExst = True
                sHelpColWidth = "20,60,"
                sHelpCol = 0
                sHelpDescCol = 1
                sHelpQuery = "select acctcode,acctdesc from glaccts" & sYearTag & " "
                ' There is no accttype test, so any active, uncancelled account of the branch with
                ' ctrldetl equal to 2 is listed.
                sHelpCond1 = "(iscancel is null or iscancel<=0) and brancode=" & currBranCode & " and (inactive is null or inactive<=0) and ctrldetl=2 "
                sHelpCond2 = ""
                sHelpOrder = "acctdesc"
                'Set SearchOrder & Select Order
                sHelpColName = "acctdesc"
                sHelpRSet = sHelpQuery & "where " & sHelpCond1 & " " & sHelpCond2 & " order by " & sHelpOrder

            Case "CASHCODE"
                sHelpCapt = "Find : Cash Accounts"
                sHelpExst = True
                sHelpColWidth = "20,60,"
                sHelpCol = 0
                sHelpDescCol = 1
                sHelpQuery = "select acctcode,acctdesc from glaccts" & sYearTag & " "
                ' sHelpCond2 is not assigned in this case. It keeps the empty string it was given
                ' at the top of HelpShow, so the where clause still reads correctly.
                sHelpCond1 = "(iscancel is null or iscancel<=0) and brancode=" & currBranCode & " and (inactive is null or inactive<=0) and ctrldetl=2 "
                ' The like patterns match accttype values that contain the text anywhere. For
                ' example, 'BANK ACCOUNTS' matches '%BANK%'.
                sHelpCond1 = sHelpCond1 & "and (accttype like '%CASH%' or accttype like '%BANK%' or accttype like '%PETTYCASH%') "
                sHelpOrder = "acctdesc"
                'Set SearchOrder & Select Order
                sHelpColName = "acctdesc"
                sHelpRSet = sHelpQuery & "where " & sHelpCond1 & " " & sHelpCond2 & " order by " & sHelpOrder

            Case "BANKCODE"
                sHelpCapt = "Find : Bank Accounts"
                sHelpExst = True
                sHelpColWidth = "20,60,"
                sHelpCol = 0
                sHelpDescCol = 1
                sHelpQuery = "select acctcode,acctdesc from glaccts" & sYearTag & " "
                ' The filters and the query text are identical to CASHCODE; only the caption
                ' differs.
                sHelpCond1 = "(iscancel is null or iscancel<=0) and brancode=" & currBranCode & " and (inactive is null or inactive<=0) and ctrldetl=2 "
                sHelpCond1 = sHelpCond1 & "and (accttype like '%CASH%' or accttype like '%BANK%' or accttype like '%PETTYCASH%') "
                sHelpOrder = "acctdesc"
                'Set SearchOrder & Select Order
                sHelpColName = "acctdesc"
                sHelpRSet = sHelpQuery & "where " & sHelpCond1 & " " & sHelpCond2 & " order by " & sHelpOrder

            Case "PETTYCASH"
                sHelpCapt = "Find : PETTYCASH Accounts"
                sHelpExst = True
                sHelpColWidth = "20,60,"
                sHelpCol = 0
                sHelpDescCol = 1
                sHelpQuery = "select acctcode,acctdesc from glaccts" & sYearTag & " "
                sHelpCond1 = "(iscancel is null or iscancel<=0) and brancode=" & currBranCode & " and (inactive is null or inactive<=0) and ctrldetl=2 "
                ' Only accttype values that contain PETTYCASH pass this filter.
                sHelpCond1 = sHelpCond1 & "and (accttype like '%PETTYCASH%') "
                sHelpOrder = "acctdesc"
                'Set SearchOrder & Select Order
                sHelpColName = "acctdesc"
                sHelpRSet = sHelpQuery & "where " & sHelpCond1 & " " & sHelpCond2 & " order by " & sHelpOrder

            Case "DEPTCODE"
                sHelpCapt = "Find : Departments"
                sHelpExst = True
                sHelpColWidth = "20,60,"
                sHelpCol = 0
                sHelpDescCol = 1
                sHelpQuery = "select deptcode,deptdesc from icdept" & sYearTag & " "
                ' Departments are filtered by branch and cancel flag only, and have no inactive
                ' test.
                sHelpCond1 = "(iscancel is null or iscancel<=0) and brancode=" & currBranCode & " "
                sHelpCond2 = ""
                sHelpOrder = "deptdesc"
                'Set SearchOrder & Select Order
                sHelpColName = "deptdesc"
                sHelpRSet = sHelpQuery & "where " & sHelpCond1 & " " & sHelpCond2 & " order by " & sHelpOrder

            Case "LOCACODE"
                sHelpCapt = "Find : Material Locations"
                sHelpExst = True
                sHelpColWidth = "20,60,"
                sHelpCol = 0
                sHelpDescCol = 1
                sHelpQuery = "select locacode,locadesc from icloca" & sYearTag & " "
                ' Locations use the same branch and cancel filter as departments.
                sHelpCond1 = "(iscancel is null or iscancel<=0) and brancode=" & currBranCode & " "
                sHelpCond2 = ""
                sHelpOrder = "locadesc"
                'Set SearchOrder & Select Order
                sHelpColName = "locadesc"
                sHelpRSet = sHelpQuery & "where " & sHelpCond1 & " " & sHelpCond2 & " order by " & sHelpOrder

            Case "ITEMBRAND"
                sHelpCapt = "Find : Item Brands"
                sHelpExst = True
                sHelpColWidth = "20,60,"
                sHelpCol = 0
                sHelpDescCol = 1
                ' Brands are not filtered by branch; every uncancelled brand is listed.
                sHelpQuery = "select brandcode,branddesc from icitembrands "
                sHelpCond1 = "(iscancel is null or iscancel<=0) "
                sHelpCond2 = ""
                sHelpOrder = "branddesc"
                'Set SearchOrder & Select Order
                sHelpColName = "branddesc"
                sHelpRSet = sHelpQuery & "where " & sHelpCond1 & " " & sHelpCond2 & " order by " & sHelpOrder

            Case "PORDNO"
                sHelpCapt = "Find : Purchase Orders"
                sHelpExst = True
                sHelpColWidth = "20,60,"
                sHelpCol = 0
                sHelpDescCol = 1
                ' This select adds up the ictran line amounts per voucher into InvAmount. The
                ' non-aggregated columns are repeated in the group by kept in sHelpQuery2.
                sHelpQuery = "select a.vochno as RefNo,a.vochdate as RefDate,"
                sHelpQuery = sHelpQuery & "sum(b.netamnt) as InvAmount,c.acctdesc as Vendor "
                sHelpQuery = sHelpQuery & "from (glmast" & sYearTag & " a "
                ' The first join is wrapped in parentheses, so the join to glaccts applies to the
                ' joined voucher-and-lines result. With the left joins, a voucher with no lines
                ' still shows up, with a null InvAmount.
                sHelpQuery = sHelpQuery & "left join ictran" & sYearTag & " b on b.brancode=a.brancode and b.vochtype=a.vochtype and b.vochno=a.vochno) "
                sHelpQuery = sHelpQuery & "left join glaccts" & sYearTag & " c on c.acctcode=a.corrcode and c.brancode=a.brancode "
                sHelpQuery2 = "group by a.vochno,a.vochdate,c.acctdesc "
                sHelpCond1 = "(a.iscancel is null or a.iscancel<=0) and a.brancode=" & currBranCode & " "
                sHelpCond1 = sHelpCond1 & "and a.vochtype in('POR') "
                sHelpCond2 = ""
                sHelpOrder = "a.vochno"
                'Set SearchOrder & Select Order
                sHelpColName = "a.vochno"
                ' The text is put together as query, where, group by and then order by. For
                ' example: "... where (a.iscancel is null or a.iscancel<=0) and a.brancode=3 and
                ' a.vochtype in('POR')   group by a.vochno,a.vochdate,c.acctdesc  order by
                ' a.vochno desc ".
                sHelpRSet = sHelpQuery
                If Len(Trim(sHelpCond1)) <> 0 Or Len(Trim(sHelpCond2)) <> 0 Then
                    sHelpRSet = sHelpRSet & " where " & sHelpCond1 & " " & sHelpCond2
                End If
                sHelpRSet = sHelpRSet & " " & sHelpQuery2 & " order by " & sHelpOrder & " desc "
                ' As with the other document lookups, clearing currValu makes a cancelled pick
                ' return an empty string.
                currValu = ""

            Case "SQUOTENO"
                sHelpCapt = "Find : Quotations"
                sHelpExst = True
                sHelpColWidth = "20,60,"
                sHelpCol = 0
                sHelpDescCol = 1
                sHelpQuery = "select a.vochno as RefNo,a.vochdate as RefDate,"
                sHelpQuery = sHelpQuery & "sum(b.netamnt) as InvAmount,c.acctdesc as Customer "
                sHelpQuery = sHelpQuery & "from (glmast" & sYearTag & " a "
                sHelpQuery = sHelpQuery & "left join ictran" & sYearTag & " b on b.brancode=a.brancode and b.vochtype=a.vochtype and b.vochno=a.vochno) "
                sHelpQuery = sHelpQuery & "left join glaccts" & sYearTag & " c on c.acctcode=a.corrcode and c.brancode=a.brancode "
                sHelpQuery2 = "group by a.vochno,a.vochdate,c.acctdesc "
                sHelpCond1 = "(a.iscancel is null or a.iscancel<=0) and a.brancode=" & currBranCode & " "
                ' The same query as PORDNO, but it filters on voucher type 'SQT' and labels the
                ' last column Customer.
                sHelpCond1 = sHelpCond1 & "and a.vochtype in('SQT') "
                sHelpCond2 = ""
                sHelpOrder = "a.vochno"
                'Set SearchOrder & Select Order
                sHelpColName = "a.vochno"
                sHelpRSet = sHelpQuery
                If Len(Trim(sHelpCond1)) <> 0 Or Len(Trim(sHelpCond2)) <> 0 Then
                    sHelpRSet = sHelpRSet & " where " & sHelpCond1 & " " & sHelpCond2
                End If
                sHelpRSet = sHelpRSet & " " & sHelpQuery2 & " order by " & sHelpOrder & " desc "
                currValu = ""

            Case "SORDERNO"
                sHelpCapt = "Find : S/Orders"
                sHelpExst = True
                sHelpColWidth = "20,60,"
                sHelpCol = 0
                sHelpDescCol = 1
                sHelpQuery = "select a.vochno as RefNo,a.vochdate as RefDate,"
                sHelpQuery = sHelpQuery & "sum(b.netamnt) as InvAmount,c.acctdesc as Customer "
                sHelpQuery = sHelpQuery & "from (glmast" & sYearTag & " a "
                sHelpQuery = sHelpQuery & "left join ictran" & sYearTag & " b on b.brancode=a.brancode and b.vochtype=a.vochtype and b.vochno=a.vochno) "
                sHelpQuery = sHelpQuery & "left join glaccts" & sYearTag & " c on c.acctcode=a.corrcode and c.brancode=a.brancode "
                sHelpQuery2 = "group by a.vochno,a.vochdate,c.acctdesc "
                sHelpCond1 = "(a.iscancel is null or a.iscancel<=0) and a.brancode=" & currBranCode & " "
                ' The same query shape, limited to voucher type 'SOR'.
                sHelpCond1 = sHelpCond1 & "and a.vochtype in('SOR') "
                sHelpCond2 = ""
                sHelpOrder = "a.vochno"
                'Set SearchOrder & Select Order
                sHelpColName = "a.vochno"
                sHelpRSet = sHelpQuery
                If Len(Trim(sHelpCond1)) <> 0 Or Len(Trim(sHelpCond2)) <> 0 Then
                    sHelpRSet = sHelpRSet & " where " & sHelpCond1 & " " & sHelpCond2
                End If
                sHelpRSet = sHelpRSet & " " & sHelpQuery2 & " order by " & sHelpOrder & " desc "
                currValu = ""

            Case "SLS_SINVNO"
                sHelpCapt = "Find : Invoices"
                sHelpExst = True
                sHelpColWidth = "20,60,"
                sHelpCol = 0
                sHelpDescCol = 1
                sHelpQuery = "select a.vochno as RefNo,a.vochdate as RefDate,"
                sHelpQuery = sHelpQuery & "sum(b.netamnt) as InvAmount,c.acctdesc as Customer "
                sHelpQuery = sHelpQuery & "from (glmast" & sYearTag & " a "
                sHelpQuery = sHelpQuery & "left join ictran" & sYearTag & " b on b.brancode=a.brancode and b.vochtype=a.vochtype and b.vochno=a.vochno) "
                ' The join conditions are listed in the order brancode then acctcode, which
                ' matches the same rows as the acctcode-then-brancode order used above.
                sHelpQuery = sHelpQuery & "left join glaccts" & sYearTag & " c on c.brancode=a.brancode and c.acctcode=a.corrcode "
                sHelpQuery2 = "group by a.vochno,a.vochdate,c.acctdesc "
                sHelpCond1 = "(a.iscancel is null or a.iscancel<=0) and a.brancode=" & currBranCode & " "
                sHelpCond1 = sHelpCond1 & "and a.vochtype in('SLS') "
                sHelpCond2 = ""
                sHelpOrder = "a.vochno"
                'Set SearchOrder & Select Order
                sHelpColName = "a.vochno"
                sHelpRSet = sHelpQuery
                If Len(Trim(sHelpCond1)) <> 0 Or Len(Trim(sHelpCond2)) <> 0 Then
                    sHelpRSet = sHelpRSet & " where " & sHelpCond1 & " " & sHelpCond2
                End If
                sHelpRSet = sHelpRSet & " " & sHelpQuery2 & " order by " & sHelpOrder & " desc "
                currValu = ""

            Case "CSL_SINVNO"
                sHelpCapt = "Find : Invoices"
                sHelpExst = True
                sHelpColWidth = "20,60,"
                sHelpCol = 0
                sHelpDescCol = 1
                sHelpQuery = "select a.vochno as RefNo,a.vochdate as RefDate,"
                sHelpQuery = sHelpQuery & "sum(b.netamnt) as InvAmount,c.acctdesc as Customer "
                sHelpQuery = sHelpQuery & "from (glmast" & sYearTag & " a "
                sHelpQuery = sHelpQuery & "left join ictran" & sYearTag & " b on b.brancode=a.brancode and b.vochtype=a.vochtype and b.vochno=a.vochno) "
                sHelpQuery = sHelpQuery & "left join glaccts" & sYearTag & " c on c.brancode=a.brancode and c.acctcode=a.corrcode "
                sHelpQuery2 = "group by a.vochno,a.vochdate,c.acctdesc "
                sHelpCond1 = "(a.iscancel is null or a.iscancel<=0) and a.brancode=" & currBranCode & " "
                ' This case is identical to SLS_SINVNO except for the voucher type 'CSL'. Both use
                ' the same caption.
                sHelpCond1 = sHelpCond1 & "and a.vochtype in('CSL') "
                sHelpCond2 = ""
                sHelpOrder = "a.vochno"
                'Set SearchOrder & Select Order
                sHelpColName = "a.vochno"
                sHelpRSet = sHelpQuery
                If Len(Trim(sHelpCond1)) <> 0 Or Len(Trim(sHelpCond2)) <> 0 Then
                    sHelpRSet = sHelpRSet & " where " & sHelpCond1 & " " & sHelpCond2
                End If
                sHelpRSet = sHelpRSet & " " & sHelpQuery2 & " order by " & sHelpOrder & " desc "
                currValu = ""

            Case "SALES_REFNO"
                sHelpCapt = "Find : Sales Invoices"
                sHelpExst = True
                ' Four widths are given because this select returns four columns.
                sHelpColWidth = "20,20,20,100,"
                sHelpCol = 0
                sHelpDescCol = 1
                ' The + joins the type and the number into one text column, so type CSL with
                ' number 00012 shows as "CSL-00012". a.vochtype must then appear in the group by
                ' as well.
                sHelpQuery = "select a.vochtype+'-'+a.vochno as RefNo,a.vochdate as RefDate,"
                sHelpQuery = sHelpQuery & "sum(b.netamnt) as InvAmount,c.acctdesc as Customer "
                sHelpQuery = sHelpQuery & "from (glmast" & sYearTag & " a "
                sHelpQuery = sHelpQuery & "left join ictran" & sYearTag & " b on b.brancode=a.brancode and b.vochtype=a.vochtype and b.vochno=a.vochno) "
                sHelpQuery = sHelpQuery & "left join glaccts" & sYearTag & " c on c.brancode=a.brancode and c.acctcode=a.corrcode "
                sHelpQuery2 = "group by a.vochtype,a.vochno,a.vochdate,c.acctdesc "
                sHelpCond1 = "(a.iscancel is null or a.iscancel<=0) and a.vochtype in('CSL','SLS') and a.brancode=" & currBranCode & " "
                ' A non-blank currValu is read as a counterparty account code, so only that
                ' account's invoices are listed. A blank value leaves out the filter and lists all
                ' CSL and SLS invoices of the branch.
                If Len(Trim(currValu)) <> 0 Then
                    sHelpCond1 = sHelpCond1 & "and a.corrcode='" & Replace(currValu, "'", "''") & "' "
                End If
                sHelpCond2 = ""
                ' The rows are sorted by a.vochno, while sHelpColName names c.acctdesc for this
                ' key.
                sHelpOrder = "a.vochno"
                'Set SearchOrder & Select Order
                sHelpColName = "c.acctdesc"
                sHelpRSet = sHelpQuery
                If Len(Trim(sHelpCond1)) <> 0 Or Len(Trim(sHelpCond2)) <> 0 Then
                    sHelpRSet = sHelpRSet & " where " & sHelpCond1 & " " & sHelpCond2
                End If
                sHelpRSet = sHelpRSet & " " & sHelpQuery2 & " order by " & sHelpOrder & " desc "
                currValu = ""

            Case "PURCHASE_REFNO"
                sHelpCapt = "Find : Purchase Invoices"
                sHelpExst = True
                sHelpColWidth = "20,60,"
                sHelpCol = 0
                sHelpDescCol = 1
                sHelpQuery = "select a.vochtype+'-'+a.vochno as RefNo,a.vochdate as RefDate,"
                sHelpQuery = sHelpQuery & "sum(b.netamnt) as InvAmount,c.acctdesc as Customer "
                sHelpQuery = sHelpQuery & "from (glmast" & sYearTag & " a "
                sHelpQuery = sHelpQuery & "left join ictran" & sYearTag & " b on b.brancode=a.brancode and b.vochtype=a.vochtype and b.vochno=a.vochno) "
                sHelpQuery = sHelpQuery & "left join glaccts" & sYearTag & " c on c.brancode=a.brancode and c.acctcode=a.corrcode "
                sHelpQuery2 = "group by a.vochtype,a.vochno,a.vochdate,c.acctdesc "
                ' The filter is written as an equality on 'PUR' rather than in(). Like
                ' SALES_REFNO, it narrows to a counterparty when currValu is not blank.
                sHelpCond1 = "(a.iscancel is null or a.iscancel<=0) and a.vochtype='PUR' and a.brancode=" & currBranCode & " "
                If Len(Trim(currValu)) <> 0 Then
                    sHelpCond1 = sHelpCond1 & "and a.corrcode='" & Replace(currValu, "'", "''") & "' "
                End If
                sHelpCond2 = ""
                sHelpOrder = "a.vochno"
                'Set SearchOrder & Select Order
                sHelpColName = "a.vochno"
                sHelpRSet = sHelpQuery
                If Len(Trim(sHelpCond1)) <> 0 Or Len(Trim(sHelpCond2)) <> 0 Then
                    sHelpRSet = sHelpRSet & " where " & sHelpCond1 & " " & sHelpCond2
                End If
                ' The final text ends with the group by on type, number, date and name, followed
                ' by a descending sort on the voucher number.
                sHelpRSet = sHelpRSet & " " & sHelpQuery2 & " order by " & sHelpOrder & " desc "
                currValu = ""

        End Select

        ' The dialog runs only after sHelpRSet and the other fields are complete, because it opens
        ' after the Select Case ends. VOCHNO and unknown keys skip it.
        If sHelpExst Then
            With New FindWind()
                ' HelpShow blocks here until FindWind closes. It must close before the sHelpSele
                ' check below, which reads the outcome.
                .ShowDialog()
                ' In Windows Forms, a form shown with ShowDialog is only hidden when it closes,
                ' not disposed, so Dispose is called here to release it.
                .Dispose()
            End With
        End If

        ' Assigning to the function name sets the return value. sHelpText is used only when
        ' sHelpSele is True, meaning a pick was made while a dialog was open.
        If sHelpSele Then
            HelpShow = sHelpText
        Else
            ' Without a pick, the result is currValu. That is an empty string for the document
            ' lookups that cleared it, and the caller's own value for the other keys.
            HelpShow = currValu
        End If

    End Function
End Module
