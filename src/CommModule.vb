Imports MySql.Data.MySqlClient

''' <summary>
''' Small helpers used across the program. PickTodayDate and GetProp read the database through
''' getdata with the company connection globals, and only PickTodayDate writes shared state
''' (sTodayDate). GetElement extracts values from tagged strings such as the one ADLink builds.
''' </summary>
Module CommModule

    Dim mQuery As String

    Public Function calcDiv(ByVal f_numeric1 As Double, ByVal f_numeric2 As Double) As Double
        ' Returns 0 when either operand is zero, so a zero divisor gives 0 instead of infinity or
        ' NaN.
        If f_numeric1 <> 0 And f_numeric2 <> 0 Then
            Return ((f_numeric1 / f_numeric2))
        Else
            Return (0)
        End If
    End Function

    Public Function DecText(ByVal mtext) As String
        Dim s As String = "", i As Integer
        For i = 1 To mtext.ToString.Length
            ' Each character is shifted down 10 code points; EncText shifts up 10, so the two
            ' reverse each other.
            s = s & Chr(Asc(Mid(mtext, i, 1)) - 10)
        Next
        Return s
    End Function

    Public Function EncText(ByVal mtext) As String
        Dim s As String = "", i As Integer
        For i = 1 To mtext.ToString.Length
            s = s & Chr(Asc(Mid(mtext, i, 1)) + 10)
        Next
        Return s
    End Function

    Public Function EncPwd(ByVal m_pwd) As String

        Dim sPwd As String = ""
        Dim i As Integer = Len(m_pwd)
        For x = 1 To i
            ' Each character is uppercased before being shifted up one, so case is lost. For
            ' example, "a" becomes "A" (65) and then "B" (66).
            sPwd = sPwd & Chr(Asc(UCase(Mid(m_pwd, x, 1))) + 1)
        Next
        Return sPwd

    End Function

    Public Function DecPwd(ByVal m_pwd) As String

        Dim sPwd As String = ""
        Dim i As Integer = Len(m_pwd)
        For x = 1 To i
            sPwd = sPwd & Chr(Asc(UCase(Mid(m_pwd, x, 1))) - 1)
        Next
        Return sPwd

    End Function

    Public Sub PickTodayDate()
        'Pickup Todayss date

        sTodayDate = Now
        ' Falls back to the local clock when the query returns no row or a null date.
        mQuery = "Select getdate() as todaydate "
        Dim dtmaster As DataTable = getdata(dsnCompType, dsnCompStr, mQuery)
        If dtmaster.Rows.Count >= 1 Then
            If IsDBNull(dtmaster.Rows(0).Item("todaydate")) = True Then

            Else
                sTodayDate = Format(dtmaster.Rows(0).Item("todaydate"), sDtQuery)

            End If
        End If

    End Sub

    Public Function GetProp(ByVal bran_code As Decimal, ByVal prop_name As String) As String

        Dim dtconfig As DataTable = getdata(dsnCompType, dsnCompStr, "select * from adconfig")
        Dim sconfig As String = ""

        Dim x As Integer
        For x = 0 To dtconfig.Rows.Count - 1
            ' This is a linear scan that takes the first row matching the branch number. The
            ' prop_name is uppercased, but the stored propname is compared as it is, so it must be
            ' stored in uppercase. The result is "" when nothing matches.
            If Convert.ToDouble(bran_code) = Val(dtconfig.Rows(x).Item("brancode")) And UCase(prop_name) = dtconfig.Rows(x).Item("propname") Then
                sconfig = dtconfig.Rows(x).Item("propvalue")
                Exit For
            End If
        Next

        Return sconfig

    End Function

    Public Function GetElement(ByVal m_string As String, ByVal m_elementfm As String, ByVal m_elementto As String) As String

        If IsDBNull(m_string) = True Or IsDBNull(m_elementfm) = True Or IsDBNull(m_elementto) = True Then Return ("")
        If Len(Trim(m_string)) <= 0 Or Len(Trim(m_elementfm)) <= 0 Or Len(Trim(m_elementto)) <= 0 Then Return ("")
        If Len(Trim(m_string)) <= Len(Trim(m_elementfm)) Then Return ("")
        If Not UCase(m_string).Contains(UCase(m_elementfm)) Then Return ("")

        Dim m_fm As Decimal = 0
        m_fm = m_string.ToUpper.IndexOf(UCase(m_elementfm))
        ' Converts the 0-based match to the 1-based start of the value. For "<UID>ab</UID>" with
        ' "<UID>", 0 + 5 + 1 = 6.
        m_fm = m_fm + Len(m_elementfm) + 1

        Dim m_to As Decimal = 0
        ' Finds the first occurrence of the end marker anywhere in the string. In the example it
        ' is at 7, so the length is 7 - 6 + 1 = 2, and Mid returns "ab". A missing end marker
        ' gives -1, which returns "".
        m_to = m_string.ToUpper.IndexOf(UCase(m_elementto))

        Dim m_len As Decimal = 0
        m_len = m_to - m_fm + 1

        If m_to < m_fm Then Return ("")

        Dim val_elem As String = ""
        val_elem = Mid(m_string, m_fm, m_len)

        Return (val_elem)

    End Function


End Module
