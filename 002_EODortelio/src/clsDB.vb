''' <summary>
''' Runs SQL text built by callers against the OLE DB database in g_con_string, opening a fresh
''' connection for each call and closing it before returning. Only InsertWithHtPara binds
''' parameters; elsewhere values are embedded in the text, and EscapeText prepares them for that.
''' Errors are caught and not rethrown, so callers get a fallback value instead of an exception.
''' Update and Delete both run through UpdateDeleteByQuery.
''' </summary>
Public Class clsDB
    ''' <summary>
    ''' Read once when the instance is created, so a later change to g_con_string affects only
    ''' instances created after it.
    ''' </summary>
    Dim m_strConnString As String = g_con_string
    Public Function Delete(strSQL As String) As String
        ' The Integer row count comes back as text, e.g. "1" for one deleted row and "0" when
        ' nothing matched or the command failed.
        Return UpdateDeleteByQuery(strSQL)
    End Function

    Public Shared Function EscapeText(value As String) As String
        If value Is Nothing Then
            Return value
        End If
        ' Doubling each single quote lets the value sit inside a '...' literal, e.g. it's becomes
        ' it''s; wildcard characters are left unchanged.
        Return value.Replace("'", "''")
    End Function

    Public Function GetDataTable(strSQL As String) As DataTable
        Dim conn As OleDb.OleDbConnection = Nothing
        ' Stays Nothing if opening the connection fails, so callers may receive Nothing; a failure
        ' during Fill returns the partly filled table.
        Dim dt = Nothing
        Try
            conn = New OleDb.OleDbConnection(m_strConnString)
            conn.Open()
            Dim _cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(strSQL, conn)
            Dim _dataAdapter As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter(_cmd)
            dt = New DataTable()
            _dataAdapter.Fill(dt)
            conn.Close()
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
            If conn IsNot Nothing Then
                conn.Close()
            End If
        End Try
        Return dt
    End Function


    Public Function Insert(strSQL As String) As Integer
        Dim conn As OleDb.OleDbConnection = Nothing
        Dim result As Integer = 0
        Try
            conn = New OleDb.OleDbConnection(m_strConnString)
            conn.Open()
            '------------------ Insert-----------------------------------------------
            Dim cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(strSQL, conn)
            cmd.CommandType = CommandType.Text
            ' Holds the number of rows inserted; if opening or executing throws, result keeps its
            ' 0.
            result = cmd.ExecuteNonQuery()

            conn.Close()
        Catch ex As Exception
            conn.Close()
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Every value is sent as its ToString() text. OLE DB fills placeholders by position, not by
    ''' name, so the entries must be added in the order of the placeholders (an ordered dictionary).
    ''' A Nothing table returns 0 without opening a connection.
    ''' </summary>
    Public Function InsertWithHtPara(strSQL As String, Optional htPara As IDictionary = Nothing) As Integer
        Dim conn As OleDb.OleDbConnection = Nothing
        Dim result As Integer = 0
        Try
            conn = New OleDb.OleDbConnection(m_strConnString)
            Dim cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(strSQL, conn)
            If Not IsNothing(htPara) Then
                For Each de As DictionaryEntry In htPara
                    ' A Nothing value makes ToString throw here, which ends the method with 0
                    ' before any statement runs.
                    cmd.Parameters.AddWithValue(de.Key, de.Value.ToString())
                Next
                '------------------ Insert-----------------------------------------------
                conn.Open()
                result = cmd.ExecuteNonQuery()
                conn.Close()
            Else
                Return 0
            End If
        Catch ex As Exception
            conn.Close()
        End Try
        Return result
    End Function

    Public Function SelectByQuery(strSQL As String) As DataTable
        Dim conn As OleDb.OleDbConnection = Nothing
        ' Created before the Try, so a failure still returns an empty table and never Nothing;
        ' callers can read Rows.Count without a check.
        Dim dt = New DataTable()
        Try
            '------------------ Select-----------------------------------------------
            conn = New OleDb.OleDbConnection(m_strConnString)
            Dim _cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(strSQL, conn)
            _cmd.CommandType = CommandType.Text
            Dim _dataAdapter As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter(_cmd)

            ' Fill leaves a connection open when it was already open before the call, so the
            ' explicit Close below is what releases it.
            conn.Open()
            _dataAdapter.Fill(dt)
            conn.Close()
        Catch ex As Exception
            conn.Close()
        End Try
        Return dt
    End Function
    Public Function Update(strSQL As String) As Integer
        Return UpdateDeleteByQuery(strSQL)
    End Function

    ''' <summary>
    ''' Returns the affected-row count from ExecuteNonQuery, or 0 when opening or executing throws.
    ''' </summary>
    Private Function UpdateDeleteByQuery(strSQL As String) As Integer
        Dim conn As OleDb.OleDbConnection = Nothing
        Dim result = Nothing
        Dim iResult As Integer = 0
        Try
            conn = New OleDb.OleDbConnection(m_strConnString)
            conn.Open()
            '------------------ Delete -----------------------------------------------
            Dim cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(strSQL, conn)
            iResult = cmd.ExecuteNonQuery()
            conn.Close()
        Catch ex As Exception
            conn.Close()
        End Try
        Return iResult
    End Function
End Class
