' Loads up to 50 rows of visited-domain history into m_dataTable through OLE DB, each joined with
' an optional icon. The constructor runs the default query, newest date first. Each search method
' rebuilds the table with a LIKE filter over domain, description, quantity and date, ordered by
' date or by quantity. All queries share one connection built from g_con_string, opened and closed
' around each query. Every query assigns a new DataTable, so references taken earlier keep the
' previous results.
Imports System.Data.OleDb
Public Class clsRecent

    Public m_dataTable As DataTable
    Private m_connetionString As String = g_con_string
    ''' <summary>
    ''' Field initializers run before the constructor body, so the connection already exists when
    ''' New calls QueryDefault.
    ''' </summary>
    Private m_connection As New OleDbConnection(m_connetionString)

    Public Sub New()
        QueryDefault()
    End Sub

    Private Sub QueryDefault()

        m_connection.Open()

        ' The LEFT OUTER JOIN keeps domains that have no icon row and gives them a null Icon; the
        ' domain column comes back under the alias Expr1.
        Dim sQuery As String = "SELECT TOP 50 [ReservedWebsiteVisualIdentificator].[Icon], [VisitedDomains].[Domain] AS Expr1, [VisitedDomains].[Description], [VisitedDomains].[Qty], [VisitedDomains].[Date] FROM ([VisitedDomains] LEFT OUTER JOIN [ReservedWebsiteVisualIdentificator] ON [VisitedDomains].[Domain] = [ReservedWebsiteVisualIdentificator].[Domain]) ORDER BY [VisitedDomains].[Date] DESC"
        Dim command As New OleDbCommand(sQuery, m_connection)
        Dim adapter As New OleDbDataAdapter(command)

        m_dataTable = New DataTable()

        adapter.Fill(m_dataTable)

        m_connection.Close()

    End Sub

    Private Sub FillIcon()

        For Each row As DataRow In m_dataTable.Rows
            Dim sAddress As String = ""
            Dim sDomain As String = ""

            If Not IsDBNull(row("Domain")) Then
                sDomain = row("Domain")
            End If

            If Not IsDBNull(row("Address")) Then
                sAddress = row("Address")
            End If

            Dim Sql As String = "SELECT TOP 1 [Icon] FROM [ReservedWebsiteVisualIdentificator] WHERE (([Domain] = ?) OR ([Domain] = ?) OR ([Domain] = ?) OR ([Domain] Like ?) OR ([Domain] = ?) OR ([Domain] Like ?))"
            row("Icon") = GetIcon(Sql, "www." & CleanAddress(sDomain), "www." & sAddress, sDomain, "*" & sDomain & "*", sDomain, "*" & sAddress)

        Next
    End Sub

    Private Sub AddSearchParameters(ByVal command As OleDbCommand, ByVal strSearch As String)
        ' Four copies are needed because the WHERE clause has four ? placeholders and OLE DB binds
        ' them by position, not by name; e.g. mail becomes %mail% in each.
        For i As Integer = 1 To 4
            command.Parameters.AddWithValue("?", "%" & strSearch & "%")
        Next
    End Sub

    Public Sub SearchTxt(ByVal strSearch As String)

        ' A blank or whitespace-only term falls back to the unfiltered default list.
        If String.IsNullOrWhiteSpace(strSearch) = False Then

            m_connection.Open()

            Dim str As String = "SELECT TOP 50 [ReservedWebsiteVisualIdentificator].[Icon], [VisitedDomains].[Domain] AS Expr1, [VisitedDomains].[Description], [VisitedDomains].[Qty], [VisitedDomains].[Date] FROM ([VisitedDomains] LEFT OUTER JOIN [ReservedWebsiteVisualIdentificator] ON [VisitedDomains].[Domain] = [ReservedWebsiteVisualIdentificator].[Domain]) WHERE (([VisitedDomains].[Domain] Like ?) OR ([VisitedDomains].[Description] Like ?) OR ([VisitedDomains].[Qty] Like ?) OR ([VisitedDomains].[Date] Like ?)) ORDER BY [VisitedDomains].[Date] DESC"

            Dim command As New OleDbCommand(str, m_connection)
            AddSearchParameters(command, strSearch)
            Dim adapter As New OleDbDataAdapter(command)

            m_dataTable = New DataTable

            ' Finally closes the shared connection even when the fill fails, so the next query can
            ' open it again.
            Try
                adapter.Fill(m_dataTable)
            Finally
                m_connection.Close()
            End Try

        Else
            QueryDefault()
        End If

    End Sub

    Public Sub SearchByOrderQty(ByVal strSearch As String)

        ' A blank term is not redirected here: an empty string becomes %% in every placeholder, so
        ' the filter no longer narrows the rows by the term.
        m_connection.Open()

        Dim str As String = "SELECT TOP 50 [ReservedWebsiteVisualIdentificator].[Icon], [VisitedDomains].[Domain] AS Expr1, [VisitedDomains].[Description], [VisitedDomains].[Qty], [VisitedDomains].[Date] FROM ([VisitedDomains] LEFT OUTER JOIN [ReservedWebsiteVisualIdentificator] ON [VisitedDomains].[Domain] = [ReservedWebsiteVisualIdentificator].[Domain]) WHERE (([VisitedDomains].[Domain] Like ?) OR ([VisitedDomains].[Description] Like ?) OR ([VisitedDomains].[Qty] Like ?) OR ([VisitedDomains].[Date] Like ?))ORDER BY [VisitedDomains].[Qty] DESC"

        Dim command As New OleDbCommand(str, m_connection)
        AddSearchParameters(command, strSearch)
        Dim adapter As New OleDbDataAdapter(command)

        m_dataTable = New DataTable

        adapter.Fill(m_dataTable)

        m_connection.Close()

    End Sub

    Public Sub SearchByOrderDate(ByVal strSearch As String)

        m_connection.Open()

        ' Same filter and the same date ordering as SearchTxt; unlike it, a blank term is not
        ' redirected to QueryDefault.
        Dim str As String = "SELECT TOP 50 [ReservedWebsiteVisualIdentificator].[Icon], [VisitedDomains].[Domain] AS Expr1, [VisitedDomains].[Description], [VisitedDomains].[Qty], [VisitedDomains].[Date] FROM ([VisitedDomains] Left OUTER JOIN [ReservedWebsiteVisualIdentificator] ON [VisitedDomains].[Domain] = [ReservedWebsiteVisualIdentificator].[Domain]) WHERE (([VisitedDomains].[Domain] Like ?) OR ([VisitedDomains].[Description] Like ?) OR ([VisitedDomains].[Qty] Like ?) OR ([VisitedDomains].[Date] Like ?))ORDER BY [VisitedDomains].[Date] DESC"

        Dim command As New OleDbCommand(str, m_connection)
        AddSearchParameters(command, strSearch)
        Dim adapter As New OleDbDataAdapter(command)

        m_dataTable = New DataTable

        adapter.Fill(m_dataTable)

        m_connection.Close()

    End Sub

    ''' <summary>
    ''' Binds each value in order to the query's placeholders and returns the first row's Icon as
    ''' text, or an empty string when nothing matches; a null Icon also becomes an empty string
    ''' through DBNull's ToString.
    ''' </summary>
    Private Function GetIcon(query As String, ParamArray values() As String) As String
        Dim dTable As New DataTable, sIcon As String = ""
        m_connection.Open()
        Dim command As New OleDbCommand(query, m_connection)
        For Each value As String In values
            command.Parameters.AddWithValue("?", value)
        Next
        Dim adapter As New OleDbDataAdapter(command)

        adapter.Fill(dTable)

        m_connection.Close()

        If dTable.Rows.Count > 0 Then
            sIcon = dTable.Rows(0)("Icon").ToString
        End If


        Return sIcon
    End Function

    'Clear address
    Public Function CleanAddress(ByVal sAddress As String) As String
        ' In Visual Basic, Nothing compares equal to an empty string, so both return an empty
        ' string here.
        If sAddress = "" Then Return ""

        sAddress = sAddress.Trim
        ' Replace removes each of these strings wherever it occurs, not only at the start.
        sAddress = sAddress.Replace("http://", "")
        sAddress = sAddress.Replace("https://", "")
        sAddress = sAddress.Replace("www.", "")
        sAddress = sAddress.Replace("ftp://", "")
        ' One trailing slash is removed only when other text precedes it, e.g. abc/ becomes abc,
        ' while a lone / stays as it is.
        If Right(sAddress, 1) = "/" And Len(sAddress) > 1 Then sAddress = Left(sAddress, Len(sAddress) - 1)

        ' Apostrophes are doubled as in an SQL string literal, e.g. it's becomes it''s.
        sAddress = sAddress.Replace("'", "''")

        Return sAddress
    End Function

End Class
