Imports MySql.Data.MySqlClient

''' <summary>
''' Database access for every module and form. Para2Var sets the connection type and string from
''' the form tag; each call opens its own MySqlConnection on that string and closes it again.
''' </summary>
Module DBFunctions

    Public dsnCompType As String = ""
    Public dsnCompStr As String = ""

    ''' <summary>
    ''' Returns the rows of a query, with its @ parameters taken from mParams. A query that fails
    ''' gives an empty table, never Nothing.
    ''' </summary>
    Public Function getdata(ByVal mCompType As String, ByVal mCompStr As String, ByVal mSql As String, ByVal ParamArray mParams() As MySqlParameter) As DataTable
        Dim dt As New DataTable
        Try
            Using conn As New MySqlConnection(mCompStr)
                Using da As New MySqlDataAdapter(mSql, conn)
                    da.SelectCommand.Parameters.AddRange(mParams)
                    da.Fill(dt)
                End Using
            End Using
        Catch ex As Exception
            Return New DataTable
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' The first column of the first row as text; "" when there is no row or the value is null.
    ''' </summary>
    Public Function getitem(ByVal mCompType As String, ByVal mCompStr As String, ByVal mSql As String) As String
        Dim dt As DataTable = getdata(mCompType, mCompStr, mSql)
        If dt.Rows.Count <= 0 OrElse IsDBNull(dt.Rows(0).Item(0)) Then Return ""
        Return dt.Rows(0).Item(0).ToString
    End Function

    ''' <summary>
    ''' Runs one statement, or several joined with ";", as a single transaction, so a failed batch
    ''' writes nothing. Returns "" on success, else the error text.
    ''' </summary>
    Public Function exec_sql(ByVal mCompType As String, ByVal mCompStr As String, ByVal mSql As String) As String
        Try
            Using conn As New MySqlConnection(mCompStr)
                conn.Open()
                Using trans As MySqlTransaction = conn.BeginTransaction()
                    Using cmd As New MySqlCommand(mSql, conn, trans)
                        cmd.ExecuteNonQuery()
                    End Using
                    trans.Commit()
                End Using
            End Using
        Catch ex As Exception
            Return ex.Message
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' True when mTable holds at least one row that meets mCondition.
    ''' </summary>
    Public Function check_tranexist(ByVal mCompType As String, ByVal mCompStr As String, ByVal mTable As String, ByVal mCondition As String) As Boolean
        Return getdata(mCompType, mCompStr, "select 1 from " & mTable & " where " & mCondition & " limit 1").Rows.Count > 0
    End Function

End Module
