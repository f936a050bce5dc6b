' Loads per-domain visit statistics from VisitedDomains, joined with stored site icons, into
' m_dataTable for display. The constructor loads every domain ordered by visit count. SearchTxt
' filters by text, and the two ordered searches keep at most 50 rows sorted by count or by date.
' Every query aliases the domain as Expr1. All methods share one instance connection that each
' opens and closes itself, so they must not run nested or at the same time.
Imports System.Data.OleDb

Public Class clsFrequent

    Public m_dataTable As DataTable

    Dim m_connectionString As String = g_con_string
    Dim m_connection As New OleDbConnection(m_connectionString)
    Public Sub New()
        QueryDefault()
    End Sub

    Private Sub QueryDefault()
        m_connection.Open()
        Dim strSQL As String = "SELECT [ReservedWebsiteVisualIdentificator].[Icon], [VisitedDomains].[Domain] AS Expr1, [VisitedDomains].[Description], [VisitedDomains].[Qty], [VisitedDomains].[Date] FROM ([VisitedDomains] LEFT OUTER JOIN [ReservedWebsiteVisualIdentificator] ON [VisitedDomains].[Domain] = [ReservedWebsiteVisualIdentificator].[Domain]) ORDER BY [VisitedDomains].[Qty] DESC"
        Dim command As New OleDbCommand(strSQL, m_connection)
        Dim oda As New OleDbDataAdapter(command)
        m_dataTable = New DataTable()
        oda.Fill(m_dataTable)
        m_connection.Close()
    End Sub

    ''' <summary>
    ''' For each row, writes the first matching stored icon, or an empty string, into Icon; the
    ''' table must have Domain, Address and Icon columns.
    ''' </summary>
    Private Sub FillIcon()
        For Each R As DataRow In m_dataTable.Rows
            Dim sAddress As String = ""
            Dim sDomain As String = ""
            If IsDBNull(R("Domain")) = False Then
                sDomain = R("Domain")
            End If
            If IsDBNull(R("Address")) = False Then
                sAddress = R("Address")
            End If
            ' The first clause uses CleanAddress, which already doubles quotes; the rest go
            ' through EscapeText.
            Dim strSql As String = "SELECT TOP 1 [Icon] FROM [ReservedWebsiteVisualIdentificator] WHERE (([Domain] = 'www." & CleanAddress(sDomain) & "') OR ([Domain] = 'www." & clsDB.EscapeText(sAddress) & "') OR ([Domain] = '" & clsDB.EscapeText(sDomain) & "') OR ([Domain] Like '*" & clsDB.EscapeText(sDomain) & "*' OR ([Domain] = '" & clsDB.EscapeText(sDomain) & "') OR ([Domain] Like '*" & clsDB.EscapeText(sAddress) & "'))"
            R("Icon") = GetIcon(strSql)
        Next
    End Sub


    Public Sub SearchTxt(strSearch As String)
        ' Blank text reloads the default list instead of running the search.
        If String.IsNullOrWhiteSpace(strSearch) = False Then
            strSearch = clsDB.EscapeText(strSearch)
            m_connection.Open()
            ' Qty and Date are matched as text, so "3" matches a count of 3, 13 or 30, as well as
            ' any date text containing a 3.
            Dim strSql As String = "SELECT [ReservedWebsiteVisualIdentificator].[Icon], [VisitedDomains].[Domain] AS Expr1, [VisitedDomains].[Description], [VisitedDomains].[Qty], [VisitedDomains].[Date] FROM ([VisitedDomains] LEFT OUTER JOIN [ReservedWebsiteVisualIdentificator] ON [VisitedDomains].[Domain] = [ReservedWebsiteVisualIdentificator].[Domain]) WHERE (([VisitedDomains].[Domain] Like '%" & strSearch & "%') OR ([VisitedDomains].[Description] Like '%" & strSearch & "%') OR ([VisitedDomains].[Qty] Like '%" & strSearch & "%') OR ([VisitedDomains].[Date] Like '%" & strSearch & "%')) ORDER BY [VisitedDomains].[Qty] DESC"
            Dim command As New OleDbCommand(strSql, m_connection)
            Dim oda As New OleDbDataAdapter(command)
            m_dataTable = New DataTable()
            ' Finally closes the connection even when Fill throws; the exception still reaches the
            ' caller.
            Try
                oda.Fill(m_dataTable)
            Finally
                m_connection.Close()
            End Try
        Else
            QueryDefault()
        End If
    End Sub
    Public Sub SearchByOrderQty(strSearch As String)
        ' Empty text is not redirected here: '%%' matches any non-null value, so the 50 highest
        ' counts come back.
        strSearch = clsDB.EscapeText(strSearch)
        m_connection.Open()
        Dim strSql As String = "SELECT TOP 50 [ReservedWebsiteVisualIdentificator].[Icon], [VisitedDomains].[Domain] AS Expr1, [VisitedDomains].[Description], [VisitedDomains].[Qty], [VisitedDomains].[Date] FROM ([VisitedDomains] LEFT OUTER JOIN [ReservedWebsiteVisualIdentificator] ON [VisitedDomains].[Domain] = [ReservedWebsiteVisualIdentificator].[Domain]) WHERE (([VisitedDomains].[Domain] Like '%" & strSearch & "%') OR ([VisitedDomains].[Description] Like '%" & strSearch & "%') OR ([VisitedDomains].[Qty] Like '%" & strSearch & "%') OR ([VisitedDomains].[Date] Like '%" & strSearch & "%'))ORDER BY [VisitedDomains].[Qty] DESC"
        Dim command As New OleDbCommand(strSql, m_connection)
        Dim oda As New OleDbDataAdapter(command)
        m_dataTable = New DataTable()
        oda.Fill(m_dataTable)
        m_connection.Close()
    End Sub
    Public Sub SearchByOrderDate(strSearch As String)
        strSearch = clsDB.EscapeText(strSearch)
        m_connection.Open()
        ' Same filter as SearchByOrderQty, but the 50 rows kept are the most recent by Date.
        Dim strSql As String = "SELECT TOP 50 [ReservedWebsiteVisualIdentificator].[Icon], [VisitedDomains].[Domain] AS Expr1, [VisitedDomains].[Description], [VisitedDomains].[Qty], [VisitedDomains].[Date] FROM ([VisitedDomains] LEFT OUTER JOIN [ReservedWebsiteVisualIdentificator] ON [VisitedDomains].[Domain] = [ReservedWebsiteVisualIdentificator].[Domain]) WHERE (([VisitedDomains].[Domain] Like '%" & strSearch & "%') OR ([VisitedDomains].[Description] Like '%" & strSearch & "%') OR ([VisitedDomains].[Qty] Like '%" & strSearch & "%') OR ([VisitedDomains].[Date] Like '%" & strSearch & "%'))ORDER BY [VisitedDomains].[Date] DESC"
        Dim command As New OleDbCommand(strSql, m_connection)
        Dim oda As New OleDbDataAdapter(command)
        m_dataTable = New DataTable()
        oda.Fill(m_dataTable)
        m_connection.Close()
    End Sub


    ''' <summary>
    ''' Returns the Icon text of the first row, or an empty string when no row matches; it uses the
    ''' shared connection.
    ''' </summary>
    Private Function GetIcon(query As String) As String
        Dim dt As DataTable = New DataTable
        Dim strIcon As String = ""
        m_connection.Open()
        Dim cmd As OleDbCommand = New OleDbCommand(query, m_connection)
        Dim da As OleDbDataAdapter = New OleDbDataAdapter(cmd)
        da.Fill(dt)
        m_connection.Close()
        If dt.Rows.Count > 0 Then
            strIcon = dt.Rows(0).Item("Icon").ToString
        End If
        GetIcon = strIcon
    End Function

    Public Function CleanAddress(sAddress As String) As String
        If sAddress = "" Then
            Return ""
        End If
        sAddress = sAddress.Trim()
        sAddress = sAddress.Replace("http://", "")
        sAddress = sAddress.Replace("https://", "")
        sAddress = sAddress.Replace("www.", "")
        sAddress = sAddress.Replace("ftp://", "")
        If Right(sAddress, 1) = "/" And Len(sAddress) > 1 Then
            sAddress = Left(sAddress, Len(sAddress) - 1)
        End If
        sAddress = sAddress.Replace("'", "''")
        Return sAddress
    End Function
End Class
