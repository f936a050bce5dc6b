' Keeps favorite pages in the Favorites table and per-domain icons in
' ReservedWebsiteVisualIdentificator. The shared methods add the page shown in a WebControlEx. If
' its Domain is still empty, the work waits for the control's DOMIsReadyEx event. The page is then
' inserted unless its address is already saved, its favicon is inserted or updated through
' clsIconIndicator, and a message reports the outcome. Instance members load favorite rows into
' m_DataTable, first from the constructor and later from the search methods, each replacing the
' table, all through one connection.
Imports System.Data.OleDb

Public Class clsFavorite

    Public m_DataTable As DataTable

    Dim m_ConnectionString As String = g_con_string
    ''' <summary>
    ''' Each instance query opens this connection at its start and closes it at its end, so those
    ''' methods must not run nested or at the same time on one instance.
    ''' </summary>
    Dim m_Connection As New OleDbConnection(m_ConnectionString)
    ''' <summary>
    ''' Carries the window from AddSiteToFavorites to DOMIsReadyEvent, whose signature has only the
    ''' control; being Shared, a second deferred add replaces it.
    ''' </summary>
    Private Shared m_favoriteWindow As FavoriteWindow

    Public Sub New()
        QueryDefault()
    End Sub

    Public Shared Sub AddSiteToFavorites(webControl As WebControlEx, favoriteWindow As FavoriteWindow)
        If String.IsNullOrEmpty(webControl.WebView.Url) Then
            Win32API.MessageBoxTimeOut(IntPtr.Zero, "Please enter URL", App.Name, CType(MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, UInteger) + &H40000UI, 0, 1000)
            Return
        End If

        m_favoriteWindow = favoriteWindow

        ' When Domain is still empty the add waits for DOMIsReadyEx; removing the handler before
        ' adding it keeps repeated calls from attaching it twice.
        If webControl.Domain = "" Then
            RemoveHandler webControl.DOMIsReadyEx, AddressOf DOMIsReadyEvent
            AddHandler webControl.DOMIsReadyEx, AddressOf DOMIsReadyEvent
        Else
            AddSiteToFavorites2(webControl, favoriteWindow)
        End If
    End Sub

    Private Shared Sub DOMIsReadyEvent(webControl As WebControlEx)
        ' Detaching first makes the deferred add run once, not on every later DOM-ready of the
        ' same control.
        RemoveHandler webControl.DOMIsReadyEx, AddressOf DOMIsReadyEvent
        AddSiteToFavorites2(webControl, m_favoriteWindow)
    End Sub

    Private Shared Sub AddSiteToFavorites2(webControl As WebControlEx, favoriteWindow As FavoriteWindow)
        Dim domain As String = webControl.Domain
        ' Add returns 0 when the address is already saved or the insert fails; only this result
        ' picks the message below, whatever happens to the icon.
        Dim result As Integer = Add(webControl.WebView, webControl.Domain)

        Dim strSql As String
        strSql = "SELECT * FROM [ReservedWebsiteVisualIdentificator] WHERE (([Domain] = '" & clsDB.EscapeText(domain) & "') OR ([Domain] = 'www." & clsDB.EscapeText(domain) & "'))"
        Dim _db As New clsDB
        Dim _iconIndicator As New clsIconIndicator
        _iconIndicator.Domain = domain
        Dim stream As New IO.MemoryStream()
        Dim m_tmpIcon As Image = webControl.WebView.Favicon
        If m_tmpIcon Is Nothing Then
            ' Pages without a favicon get the bundled resource _4 icon, so clsIconIndicator always
            ' receives an image and does not skip the write.
            m_tmpIcon = My.Resources.Resources._4.ToBitmap()
        End If
        m_tmpIcon.Save(stream, Imaging.ImageFormat.Png)
        _iconIndicator.Icon = m_tmpIcon

        Dim insertUpdateFaviconResult As Integer = 0
        ' No matching row leads to an insert, and that includes a failed query, because
        ' SelectByQuery then returns an empty table; otherwise the stored icon is replaced.
        If _db.SelectByQuery(strSql).Rows.Count = 0 Then
            insertUpdateFaviconResult = _iconIndicator.Insert()
        Else
            insertUpdateFaviconResult = _iconIndicator.Update()
        End If

        If result > 0 Then
            Win32API.MessageBoxTimeOut(IntPtr.Zero, "Added to favorites", App.Name, CType(MsgBoxStyle.Information + MsgBoxStyle.OkOnly, UInteger) + &H40000UI, 0, 1000)
            If favoriteWindow IsNot Nothing AndAlso favoriteWindow.Visible Then
                If Not IsNothing(favoriteWindow) Then
                    favoriteWindow.RefreshList()
                End If
            End If
        Else
            Win32API.MessageBoxTimeOut(IntPtr.Zero, "Exists in favorites", App.Name, CType(MsgBoxStyle.Information + MsgBoxStyle.OkOnly, UInteger), 0, 1000)
        End If
    End Sub
    Public Shared Function Add(webView As WebBrowser.WebView, domain As String) As Integer
        Dim address As String = webView.Url
        Dim description As String = webView.Title
        ' Stored as a percentage, e.g. a ZoomFactor of 1.25 gives 125.
        Dim zoom As Double = webView.ZoomFactor * 100
        Dim scrollX As String = webView.GetScrollOffset().X.ToString
        Dim scrollY As String = webView.GetScrollOffset().Y.ToString
        Dim result As Integer = 0
        ' Duplicates are judged by exact address text alone, so the same page under a different
        ' query string is saved again.
        If Not CheckAddressExist(address) Then
            result = Insert(address, domain, description, zoom, scrollX, scrollY)
        End If
        Return result
    End Function

    Public Shared Function CheckAddressExist(address As String) As Boolean
        Dim _DB As New clsDB
        ' Val([Zoom]) >= 0 skips negative zooms, e.g. "-100" gives -100, so such an address counts
        ' as not yet saved and can be inserted again.
        Dim strSql As String = "SELECT * FROM [Favorites] WHERE [Address] = '" & clsDB.EscapeText(address) & "' AND Val([Zoom]) >= 0"
        Dim _Result As DataTable = _DB.SelectByQuery(strSql)
        Dim blnResult As Boolean = True
        If _Result.Rows.Count = 0 Then
            blnResult = False
        End If
        Return blnResult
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
    Public Sub DeleteByID(id As String)
        ' Val turns the text into a number, so non-numeric text gives 0 and leading digits are
        ' kept, e.g. "12abc" gives 12; the returned count is discarded.
        Dim strSql As String = "DELETE FROM [Favorites] WHERE [ID] = " & Val(id)
        Dim _DB As New clsDB
        Dim _result As String = _DB.Delete(strSql)
    End Sub
    ''' <summary>
    ''' For each row, writes the first matching stored icon, or an empty string, into Icon; the
    ''' table must have Domain, Address and Icon columns.
    ''' </summary>
    Private Sub FillIcon()
        For Each R As DataRow In m_DataTable.Rows
            Dim sAddress As String = ""
            Dim sDomain As String = ""
            If IsDBNull(R("Domain")) = False Then
                sDomain = R("Domain")
            End If
            If IsDBNull(R("Address")) = False Then
                sAddress = R("Address")
            End If
            ' CleanAddress already doubles quotes, so the first clause skips EscapeText; TOP 1
            ' takes whichever match comes first, so a loose Like match can win over an exact one.
            Dim strSql As String = "SELECT TOP 1 [Icon] FROM [ReservedWebsiteVisualIdentificator] WHERE (([Domain] = 'www." & CleanAddress(sDomain) & "') OR ([Domain] = 'www." & clsDB.EscapeText(sAddress) & "') OR ([Domain] = '" & clsDB.EscapeText(sDomain) & "') OR ([Domain] Like '*" & clsDB.EscapeText(sDomain) & "*') OR ([Domain] = '" & clsDB.EscapeText(sDomain) & "') OR ([Domain] Like '*" & clsDB.EscapeText(sAddress) & "'))"
            R("Icon") = GetIcon(strSql)
        Next
    End Sub
    Private Function GetIcon(query As String) As String
        Dim dt As DataTable = New DataTable
        Dim strIcon As String = ""
        ' Uses the shared instance connection; the result is the Icon text of the first row, or an
        ' empty string when nothing matches.
        m_Connection.Open()
        Dim cmd As OleDbCommand = New OleDbCommand(query, m_Connection)
        Dim da As OleDbDataAdapter = New OleDbDataAdapter(cmd)
        da.Fill(dt)
        m_Connection.Close()
        If dt.Rows.Count > 0 Then
            strIcon = dt.Rows(0).Item("Icon").ToString
        End If
        GetIcon = strIcon
    End Function

    ''' <summary>
    ''' Reads the saved row for an exact address with a non-negative zoom; with no match, a new
    ''' default SavedTab is returned rather than Nothing.
    ''' </summary>
    Public Shared Function GetFavoritePageParams(url As String) As SavedTab
        Dim _DB As New clsDB
        Dim strSql As String = "SELECT * FROM [Favorites] WHERE [Address] = '" & clsDB.EscapeText(url) & "' AND Val([Zoom]) >= 0;"

        Dim _ConnectionString As String = g_con_string
        Dim _connection As New OleDbConnection(_ConnectionString)
        Dim _command As OleDbCommand = New OleDbCommand(strSql, _connection)
        _connection.Open()
        Dim _reader As OleDbDataReader = _command.ExecuteReader()

        Dim _result As SavedTab = Nothing

        If _reader.HasRows Then
            Dim _ArrayItems As System.Collections.ObjectModel.Collection(Of SavedTab) = SavedTab.ReadList(_reader)
            _result = _ArrayItems(0)
        Else
            _result = New SavedTab
        End If
        _reader.Close()
        _connection.Close()

        Return _result
    End Function

    Public Shared Function Insert(address As String, domain As String, description As String, zoom As Double, scrollX As Integer, scrollY As Integer) As Integer
        Dim result As Integer
        Dim _db As New clsDB
        Dim strSql As String
        ' Both timestamps use the MM/dd/yyyy HH:mm pattern, Qty starts at '1' and Zoom goes in as
        ' its ToString text, e.g. 125 becomes '125'; scroll offsets are bare numbers.
        strSql = "INSERT INTO [Favorites] ([Domain], [Address], [Description], [AddedOn], [Qty], [LastAccessed], [Zoom],[ScrollX],[ScrollY]) VALUES ('" & clsDB.EscapeText(domain) & "', '" & clsDB.EscapeText(address) & "', '" & clsDB.EscapeText(description) & "', '" & DateTime.Now.ToString("MM/dd/yyyy HH:mm") & "', '1', '" & DateTime.Now.ToString("MM/dd/yyyy HH:mm") & "', '" & (zoom).ToString() & "'," & scrollX & "," & scrollY & ")"
        result = _db.Insert(strSql)

        Return result
    End Function

    Private Sub QueryDefault()
        m_Connection.Open()
        ' The left joins keep favorites with no visit record or no stored icon, whose Qty, Date
        ' and Icon then come back as DBNull; Zoom text starting with "-" is hidden.
        Dim strSql As String = "SELECT [ReservedWebsiteVisualIdentificator].[Icon], [Favorites].[ID], [Favorites].[Domain], [Favorites].[Address], [Favorites].[Description], [VisitedDomains].[Qty], [VisitedDomains].[Date],[Favorites].[Zoom] FROM ([Favorites] LEFT JOIN [VisitedDomains] ON [VisitedDomains].[Domain]=[Favorites].[Domain]) LEFT JOIN [ReservedWebsiteVisualIdentificator] ON [Favorites].[Domain]=[ReservedWebsiteVisualIdentificator].[Domain] WHERE NOT ([Favorites].[Zoom] LIKE '-%') ORDER BY [VisitedDomains].[Qty] DESC"
        Dim command As New OleDbCommand(strSql, m_Connection)
        Dim oda As New OleDbDataAdapter(command)
        m_DataTable = New DataTable()
        oda.Fill(m_DataTable)
        m_Connection.Close()
    End Sub
    Public Sub SearchByOrderDate(strSearch As String)
        ' Only quotes are escaped; wildcard characters in the search text are not.
        strSearch = clsDB.EscapeText(strSearch)
        m_Connection.Open()
        ' Unlike the default list there is no Zoom filter, the domain comes back as Expr1 and
        ' Favorites.Qty and LastAccessed replace the visit columns, newest first.
        Dim strSql As String = "SELECT [ReservedWebsiteVisualIdentificator].[Icon], [Favorites].[ID], [Favorites].[Domain] AS Expr1, [Favorites].[Address], [Favorites].[Description], [Favorites].[Qty], [Favorites].[LastAccessed], [ReservedWebsiteVisualIdentificator].[Domain] FROM ([Favorites] LEFT OUTER JOIN [ReservedWebsiteVisualIdentificator] ON [Favorites].[Domain] = [ReservedWebsiteVisualIdentificator].[Domain]) WHERE (([Favorites].[Domain] Like '%" & strSearch & "%') OR ([Favorites].[Address] Like '%" & strSearch & "%') OR ([Favorites].[Description] Like '%" & strSearch & "%') OR ([Favorites].[Qty] Like '%" & strSearch & "%') OR ([Favorites].[LastAccessed] Like '%" & strSearch & "%')) ORDER BY [Favorites].[LastAccessed] DESC"
        Dim command As New OleDbCommand(strSql, m_Connection)
        Dim oda As New OleDbDataAdapter(command)
        m_DataTable = New DataTable()
        oda.Fill(m_DataTable)
        m_Connection.Close()
    End Sub

    Public Sub SearchByOrderQty(strSearch As String)
        strSearch = clsDB.EscapeText(strSearch)
        m_Connection.Open()
        ' Same columns and filter as SearchByOrderDate, but rows whose Zoom starts with "-" are
        ' dropped and the favorite's own Qty sets the order.
        Dim strSql As String = "SELECT [ReservedWebsiteVisualIdentificator].[Icon], [Favorites].[ID], [Favorites].[Domain] AS Expr1, [Favorites].[Address], [Favorites].[Description], [Favorites].[Qty], [Favorites].[LastAccessed], [ReservedWebsiteVisualIdentificator].[Domain] FROM ([Favorites] LEFT OUTER JOIN [ReservedWebsiteVisualIdentificator] ON [Favorites].[Domain] = [ReservedWebsiteVisualIdentificator].[Domain]) WHERE (([Favorites].[Domain] Like '%" & strSearch & "%') OR ([Favorites].[Address] Like '%" & strSearch & "%') OR ([Favorites].[Description] Like '%" & strSearch & "%') OR ([Favorites].[Qty] Like '%" & strSearch & "%') OR ([Favorites].[LastAccessed] Like '%" & strSearch & "%')) AND (NOT ([Favorites].[Zoom] Like'-%'))ORDER BY [Favorites].[Qty] DESC"
        Dim command As New OleDbCommand(strSql, m_Connection)
        Dim oda As New OleDbDataAdapter(command)
        m_DataTable = New DataTable()
        oda.Fill(m_DataTable)
        m_Connection.Close()
    End Sub

    Public Sub SearchTxt(strSearch As String)
        ' Blank or whitespace-only text reloads the default list instead of searching.
        If String.IsNullOrWhiteSpace(strSearch) = False Then
            strSearch = clsDB.EscapeText(strSearch)
            Try
                m_Connection.Open()
                ' Date parts are compared as text, so "5" matches month 5, days 5, 15 or 25, or
                ' any year containing a 5; no ORDER BY is applied.
                Dim strSql As String = "SELECT [ReservedWebsiteVisualIdentificator].[Icon], [Favorites].[ID], [Favorites].[Domain] As Expr1, [Favorites].[Address], [Favorites].[Description], [Favorites].[Qty], [VisitedDomains].[Date], [ReservedWebsiteVisualIdentificator].[Domain], [Favorites].[Zoom] FROM ([Favorites] LEFT OUTER JOIN [ReservedWebsiteVisualIdentificator] ON [Favorites].[Domain] = [ReservedWebsiteVisualIdentificator].[Domain]) LEFT JOIN [VisitedDomains] ON [VisitedDomains].[Domain]=[Favorites].[Domain] WHERE (([Favorites].[Domain] Like '%" & strSearch & "%') OR ([Favorites].[Address] Like '%" & strSearch & "%') OR ([Favorites].[Description] Like '%" & strSearch & "%') OR ( CStr(Year([VisitedDomains].[Date])) like '%" & strSearch & "%') OR ( CStr(Month([VisitedDomains].[Date])) like '%" & strSearch & "%') OR ( CStr(Day([VisitedDomains].[Date])) like '%" & strSearch & "%'))"
                Dim command As New OleDbCommand(strSql, m_Connection)
                Dim oada As New OleDbDataAdapter(command)
                m_DataTable = New DataTable()
                oada.Fill(m_DataTable)
            Catch ex As Exception
            End Try
            ' An error inside the Try is swallowed: m_DataTable keeps the previous table if Open
            ' failed, or the new, possibly partial, one if the query failed.
            m_Connection.Close()
        Else
            QueryDefault()
        End If
    End Sub

End Class
