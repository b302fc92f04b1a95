Imports System.IO

''' <summary>
''' Opens the screen tied to a menu entry, found either by its menu description (ShowSource) or by
''' its form parameter (ShowSourceDoc). Each routine clears the shared menu globals, queries admenu
''' for the first visible, uncancelled, top-level 'T' entry that matches, and copies that row into
''' those globals. User types "A" and "S" get every right; other users need a rights row in
''' aduserauth. It then builds a tagged parameter string and shows the screen modally, preferring a
''' component assembly in the components folder over a form class compiled into the application.
''' Nothing opens when no row matches.
''' </summary>
Module ADLink

    ''' <summary>
    ''' Tagged parameter string handed to a component's callform. Both routines rebuild it from
    ''' empty, so no value carries over from an earlier call.
    ''' </summary>
    Dim mstrPass As String
    ''' <summary>
    ''' Module-level flags shared by both routines. They are reset at the start of each call because
    ''' module state persists between calls.
    ''' </summary>
    Dim FrmExist As Boolean = False
    Dim DLLExist As Boolean = False
    Dim mQuery As String

    Public Sub ShowSource(ByVal mMenuName As String, ByVal mlinkdoc As String)

        ' The defaults stay in the globals when the query returns no row. Here that means an empty
        ' menu id and form name, the caller's menu name, and full access.
        FrmExist = False
        DLLExist = False

        sMenuid = ""
        sMenudesc = mMenuName
        sFormname = ""
        sFormpara = ""
        sModuleId = ""
        sDLLName = ""
        sAccess = "11111"
        sLinkDoc = mlinkdoc

        ' For user types "A" and "S" the rights columns are the literal 1, so all five flags come
        ' out as "1". The apostrophes in the menu name are doubled so the name can sit inside the
        ' quoted SQL literal.
        If sUserType = "A" Or sUserType = "S" Then
            mQuery = "select a.moduleid,a.menuid,a.menulevel,a.menudesc,a.iconno,a.submenu,a.notshow,a.dllname,"
            mQuery = mQuery + "a.formtype, a.formname, a.formpara, a.iscancel,"
            mQuery = mQuery + "1 as alowview,1 as alowadd,1 as alowedt,1 as alowdel,1 as alowprnt,1 as alowchck "
            mQuery = mQuery + "from admenu a, adcompmodules b "
            mQuery = mQuery + "where (a.iscancel is null or a.iscancel<=0) and a.moduleid=b.moduleid "
            mQuery = mQuery + "and (a.notshow is null or a.notshow<=0) and a.formtype='T' and a.submenu=0 and a.menudesc='" + Replace(mMenuName, "'", "''") + "' "
            mQuery = mQuery + "order by a.menuid "

        Else
            ' Other users see only entries that have an aduserauth row for their user id with
            ' alowview of at least 1. Their rights come from that row.
            mQuery = "select a.moduleid,a.menuid,a.menulevel,a.menudesc,a.iconno,a.submenu,a.notshow,a.dllname,"
            mQuery = mQuery + "a.formtype, a.formname, a.formpara, a.iscancel,"
            mQuery = mQuery + "b.alowview,b.alowadd,b.alowedt,b.alowdel,b.alowprnt,b.alowchck "
            mQuery = mQuery + "from admenu a, aduserauth b, adcompmodules c "
            mQuery = mQuery + "where (a.iscancel is null or a.iscancel<=0) and a.moduleid=c.moduleid "
            mQuery = mQuery + "and (a.notshow is null or a.notshow<=0) and (b.alowview is not null and b.alowview>=1) "
            mQuery = mQuery + "and a.menuid = b.menuid and b.userid='" + Replace(sUserId, "'", "''") + "' and a.formtype='T' and a.submenu=0 and a.menudesc='" + Replace(mMenuName, "'", "''") + "' "
            mQuery = mQuery + "order by a.menuid "

        End If

        Dim dtMenu As DataTable = getdata(dsnCompType, dsnCompStr, mQuery)

        ' When several entries match, only the one with the lowest menuid is used, because the
        ' results are ordered by menuid.
        If dtMenu.Rows.Count >= 1 Then
            sAccess = ""
            sMenuid = IIf(IsDBNull(dtMenu.Rows(0).Item("menuid")) = True, "", dtMenu.Rows(0).Item("menuid"))
            sMenudesc = IIf(IsDBNull(dtMenu.Rows(0).Item("menudesc")) = True, "", dtMenu.Rows(0).Item("menudesc"))
            sFormname = IIf(IsDBNull(dtMenu.Rows(0).Item("formname")) = True, "", dtMenu.Rows(0).Item("formname"))
            sFormpara = IIf(IsDBNull(dtMenu.Rows(0).Item("formpara")) = True, "", dtMenu.Rows(0).Item("formpara"))
            sModuleId = IIf(IsDBNull(dtMenu.Rows(0).Item("moduleid")) = True, "", dtMenu.Rows(0).Item("moduleid"))
            sDLLName = IIf(IsDBNull(dtMenu.Rows(0).Item("DLLName")) = True, "", dtMenu.Rows(0).Item("DLLName"))
            ' The access string is always five characters in the order add, edit, delete, print,
            ' view. Val treats null or non-numeric values as 0. For example, the values 1, 0, 0,
            ' 2, 1 give "10011".
            sAccess = sAccess & IIf(Val(dtMenu.Rows(0).Item("AlowAdd").ToString) >= 1, "1", "0")
            sAccess = sAccess & IIf(Val(dtMenu.Rows(0).Item("AlowEdt").ToString) >= 1, "1", "0")
            sAccess = sAccess & IIf(Val(dtMenu.Rows(0).Item("AlowDel").ToString) >= 1, "1", "0")
            sAccess = sAccess & IIf(Val(dtMenu.Rows(0).Item("AlowPrnt").ToString) >= 1, "1", "0")
            sAccess = sAccess & IIf(Val(dtMenu.Rows(0).Item("AlowView").ToString) >= 1, "1", "0")

            Dim oDLL As Object

            ' Values are inserted without escaping. A receiver can read each value back with
            ' GetElement, for example GetElement(mstrPass, "<UID>", "</UID>").
            mstrPass = ""
            mstrPass = mstrPass + "<CTYPE>" + dsnCompType + "</CTYPE>"
            mstrPass = mstrPass + "<CSTR>" + dsnCompStr + "</CSTR>"
            mstrPass = mstrPass & "<CID>" & sCompCode & "</CID>"
            mstrPass = mstrPass & "<BID>" & sBranCode & "</BID>"
            mstrPass = mstrPass + "<UID>" + sUserId + "</UID>"
            mstrPass = mstrPass + "<MDES>" + sMenudesc + "</MDES>"
            mstrPass = mstrPass + "<FPAR>" + sFormpara + "</FPAR>"
            mstrPass = mstrPass + "<YID>" + sYearId + "</YID>"

            mstrPass = mstrPass + "<ACCESS>" + sAccess + "</ACCESS>"
            mstrPass = mstrPass + "<LINKDOC>" + sLinkDoc + "</LINKDOC>"

            If sFormname.Trim.Length > 0 Then FrmExist = True
            ' A DLL name only counts when the file exists. If the file is missing, DLLExist stays
            ' False and the code falls back to the form name.
            If sDLLName.Trim.Length > 0 Then
                If File.Exists(sStartupPath + "\components\" + sDLLName + ".dll") = False Then
                    DLLExist = False
                Else
                    DLLExist = True
                End If
            End If

            ' When both a component and a form name are present, the component wins.
            If DLLExist = True Then
                Dim oAsmb As System.Reflection.Assembly
                Dim dllType As Type
                oAsmb = System.Reflection.Assembly.LoadFrom(sStartupPath + "\components\" + sDLLName + ".dll")
                ' The type is looked up as the uppercased "<DLLName>.MAINCLASS". Assembly.GetType
                ' is case-sensitive, so the class must be declared with that uppercase full name;
                ' otherwise dllType is Nothing and CreateInstance throws.
                dllType = oAsmb.GetType(UCase(sDLLName + ".MainClass"))
                Dim o As System.Object
                o = System.Activator.CreateInstance(dllType)
                ' callform and Showdialog are resolved at run time through late binding. The
                ' object that callform returns must expose Showdialog.
                oDLL = o.callform(mstrPass)
                oDLL.Showdialog()
            Else
                If FrmExist = True Then
                    Dim frm As String = sFormname
                    ' The form type is resolved as the application's product name plus the stored
                    ' form name. Because ignoreCase and throwOnError are both True, the letter
                    ' case may differ, but a name that does not resolve raises an exception.
                    Dim frmname As String = Application.ProductName + "." + frm
                    Dim frmsource As Type = Type.GetType(frmname, True, True)
                    oDLL = CType(Activator.CreateInstance(frmsource), Form)
                    oDLL.Showdialog()
                    On Error GoTo 0
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Behaves like ShowSource, but matches the entry whose formpara equals mDocType instead of
    ''' matching by menu description.
    ''' </summary>
    Public Sub ShowSourceDoc(ByVal mDocType As String, ByVal mlinkdoc As String)

        FrmExist = False
        DLLExist = False

        sMenuid = ""
        ' Unlike ShowSource, the description starts empty and is filled only from a matching row.
        sMenudesc = ""
        sFormname = ""
        sFormpara = ""
        sModuleId = ""
        sDLLName = ""
        sAccess = "11111"
        sLinkDoc = mlinkdoc

        If sUserType = "A" Or sUserType = "S" Then
            mQuery = "select a.moduleid,a.menuid,a.menulevel,a.menudesc,a.iconno,a.submenu,a.notshow,a.dllname,"
            mQuery = mQuery + "a.formtype, a.formname, a.formpara, a.iscancel,"
            mQuery = mQuery + "1 as alowview,1 as alowadd,1 as alowedt,1 as alowdel,1 as alowprnt,1 as alowchck "
            mQuery = mQuery + "from admenu a, adcompmodules b "
            mQuery = mQuery + "where (a.iscancel is null or a.iscancel<=0) and a.moduleid=b.moduleid "
            mQuery = mQuery + "and (a.notshow is null or a.notshow<=0) and a.formtype='T' and a.submenu=0 and a.formpara='" + Replace(mDocType, "'", "''") + "' "
            mQuery = mQuery + "order by a.menuid "

        Else
            mQuery = "select a.moduleid,a.menuid,a.menulevel,a.menudesc,a.iconno,a.submenu,a.notshow,a.dllname,"
            mQuery = mQuery + "a.formtype, a.formname, a.formpara, a.iscancel,"
            mQuery = mQuery + "b.alowview,b.alowadd,b.alowedt,b.alowdel,b.alowprnt,b.alowchck "
            mQuery = mQuery + "from admenu a, aduserauth b, adcompmodules c "
            mQuery = mQuery + "where (a.iscancel is null or a.iscancel<=0) and a.moduleid=c.moduleid "
            mQuery = mQuery + "and (a.notshow is null or a.notshow<=0) and (b.alowview is not null and b.alowview>=1) "
            mQuery = mQuery + "and a.menuid = b.menuid and b.userid='" + Replace(sUserId, "'", "''") + "' and a.formtype='T' and a.submenu=0 and a.formpara='" + Replace(mDocType, "'", "''") + "' "
            mQuery = mQuery + "order by a.menuid "

        End If

        Dim dtMenu As DataTable = getdata(dsnCompType, dsnCompStr, mQuery)

        If dtMenu.Rows.Count >= 1 Then
            sAccess = ""
            sMenuid = IIf(IsDBNull(dtMenu.Rows(0).Item("menuid")) = True, "", dtMenu.Rows(0).Item("menuid"))
            sMenudesc = IIf(IsDBNull(dtMenu.Rows(0).Item("menudesc")) = True, "", dtMenu.Rows(0).Item("menudesc"))
            sFormname = IIf(IsDBNull(dtMenu.Rows(0).Item("formname")) = True, "", dtMenu.Rows(0).Item("formname"))
            sFormpara = IIf(IsDBNull(dtMenu.Rows(0).Item("formpara")) = True, "", dtMenu.Rows(0).Item("formpara"))
            sModuleId = IIf(IsDBNull(dtMenu.Rows(0).Item("moduleid")) = True, "", dtMenu.Rows(0).Item("moduleid"))
            sDLLName = IIf(IsDBNull(dtMenu.Rows(0).Item("DLLName")) = True, "", dtMenu.Rows(0).Item("DLLName"))
            sAccess = sAccess & IIf(Val(dtMenu.Rows(0).Item("AlowAdd").ToString) >= 1, "1", "0")
            sAccess = sAccess & IIf(Val(dtMenu.Rows(0).Item("AlowEdt").ToString) >= 1, "1", "0")
            sAccess = sAccess & IIf(Val(dtMenu.Rows(0).Item("AlowDel").ToString) >= 1, "1", "0")
            sAccess = sAccess & IIf(Val(dtMenu.Rows(0).Item("AlowPrnt").ToString) >= 1, "1", "0")
            sAccess = sAccess & IIf(Val(dtMenu.Rows(0).Item("AlowView").ToString) >= 1, "1", "0")

            Dim oDLL As Object

            mstrPass = ""
            mstrPass = mstrPass + "<CTYPE>" + dsnCompType + "</CTYPE>"
            mstrPass = mstrPass + "<CSTR>" + dsnCompStr + "</CSTR>"
            mstrPass = mstrPass & "<CID>" & sCompCode & "</CID>"
            mstrPass = mstrPass & "<BID>" & sBranCode & "</BID>"
            mstrPass = mstrPass + "<UID>" + sUserId + "</UID>"
            mstrPass = mstrPass + "<MDES>" + sMenudesc + "</MDES>"
            mstrPass = mstrPass + "<FPAR>" + sFormpara + "</FPAR>"
            mstrPass = mstrPass + "<YID>" + sYearId + "</YID>"

            mstrPass = mstrPass + "<ACCESS>" + sAccess + "</ACCESS>"
            mstrPass = mstrPass + "<LINKDOC>" + sLinkDoc + "</LINKDOC>"

            If sFormname.Trim.Length > 0 Then FrmExist = True
            If sDLLName.Trim.Length > 0 Then
                If File.Exists(sStartupPath + "\components\" + sDLLName + ".dll") = False Then
                    DLLExist = False
                Else
                    DLLExist = True
                End If
            End If

            If DLLExist = True Then
                Dim oAsmb As System.Reflection.Assembly
                Dim dllType As Type
                oAsmb = System.Reflection.Assembly.LoadFrom(sStartupPath + "\components\" + sDLLName + ".dll")
                dllType = oAsmb.GetType(UCase(sDLLName + ".MainClass"))
                Dim o As System.Object
                o = System.Activator.CreateInstance(dllType)
                oDLL = o.callform(mstrPass)
                oDLL.Showdialog()
            Else
                If FrmExist = True Then
                    Dim frm As String = sFormname
                    Dim frmname As String = Application.ProductName + "." + frm
                    Dim frmsource As Type = Type.GetType(frmname, True, True)
                    oDLL = CType(Activator.CreateInstance(frmsource), Form)
                    oDLL.Showdialog()
                    On Error GoTo 0
                End If
            End If
        End If
    End Sub


End Module
