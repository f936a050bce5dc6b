Imports System.Data
Imports System.Data.OleDb
Imports System.Text
Imports System.Xml
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Data.Common
Imports System.Linq
Imports System.Security.Cryptography
Imports System.Globalization

''' <summary>
''' Data-access helper with two styles of use. Shared members each open a private connection from
''' g_con_string and close it before returning. Instance members share the DBCon, DBCmd and DBReader
''' fields, closing DBCon if it is open and then reopening it for every query, so one instance runs
''' one query at a time. Most SQL is built by joining strings, so values placed inside quotes must
''' already have their apostrophes doubled; SaveVisitedSite and CleanAddress do that before calling
''' the insert and update helpers.
''' </summary>
Public Class Database
    ''' <summary>
    ''' Connection shared by every instance method, created once per Database object. Opening an
    ''' OleDbConnection that is already open throws, which is why the instance methods test State
    ''' and close it first.
    ''' </summary>
    Dim DBCon As New OleDbConnection(g_con_string)
    ''' <summary>
    ''' Command and reader most recently used by an instance method. Each query overwrites them, so
    ''' they hold nothing between calls that a caller can rely on.
    ''' </summary>
    Dim DBCmd As OleDbCommand
    Dim DBReader As OleDbDataReader

#Region "Public Variables"
    Public _RecordCount As Integer
    Public Exception As String
#End Region

    Public Shared Sub DeleteBookmark(id As Integer)
        Dim db As New clsDB()
        ' id is an Integer, so ToString yields only digits and an optional minus sign; for example
        ' 42 gives "DELETE FROM [Favorites] WHERE [ID]=42".
        Dim sSQL As String = "DELETE FROM [Favorites] WHERE [ID]=" & id.ToString()
        db.Delete(sSQL)
    End Sub

    ''' <summary>
    ''' Runs any text query and returns a DataSet filled by an OleDbDataAdapter. On an error the
    ''' exception text goes to the console and the DataSet is returned as filled so far, often with
    ''' no tables at all. Callers therefore test it with recordCount, which reports 0 in that case.
    ''' The connection is closed in Finally whether or not the fill succeeded.
    ''' </summary>
    Public Shared Function GetDataSet(sQueryNeedUpd As String) As DataSet
        Dim result As New DataSet()
        Dim dbConnection As New OleDbConnection(g_con_string)
        Try
            dbConnection.Open()
            Dim cmd As New OleDbCommand()
            cmd.Connection = dbConnection
            cmd.CommandType = CommandType.Text
            cmd.CommandText = sQueryNeedUpd
            Dim da As New OleDbDataAdapter(cmd)
            da.Fill(result)
        Catch ex As Exception
            Console.Write(ex.ToString())
        Finally
            If (dbConnection.State = ConnectionState.Open) Then
                dbConnection.Close()
            End If
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Looks up a VisitedSites row by exact address and returns its ID, or 0 when no row matches.
    ''' The address is placed inside quotes, so apostrophes must already be doubled; SaveVisitedSite
    ''' passes the cleaned address for that reason. There is no Try block here, so a database error
    ''' reaches the caller.
    ''' </summary>
    Public Shared Function GetVisitedSitesID(sAddress As String) As Integer
        Dim DBCon As New OleDbConnection(g_con_string)
        Dim sCmd As String
        Dim lngAns As Integer
        Dim DBCmd As OleDbCommand
        Dim DBReader As OleDbDataReader

        DBCon.Open()
        sCmd = "SELECT ID FROM VisitedSites WHERE address='" & sAddress & "'"
        DBCmd = New OleDbCommand(sCmd, DBCon)
        DBReader = DBCmd.ExecuteReader()
        ' 0 means "not found"; SaveVisitedSite inserts a new row when it gets any value that is
        ' not above 0.
        lngAns = 0
        ' If several rows share the address, the loop keeps the ID of the last row the reader
        ' returns.
        While DBReader.Read()
            lngAns = DBReader(0)
        End While

        DBReader.Close()
        DBCmd.Dispose()
        DBCon.Close()
        Return lngAns
    End Function

    ''' <summary>
    ''' Reads one column, named by varName, from the first row of Options and returns it as a
    ''' string. The name goes into the SQL as an identifier, so it must be a real column name.
    ''' GetString throws when the value is DBNull or not text; the empty Catch turns that, a missing
    ''' column or an empty table into an empty string.
    ''' </summary>
    Public Shared Function GetOptionsVariableValue(varName As String) As String
        Dim DBCon = New OleDbConnection(g_con_string)
        DBCon.Open()

        Dim query = New OleDbCommand()
        query.Connection = DBCon
        query.CommandText = "SELECT TOP 1 " & varName & " FROM Options"

        Dim result = ""
        Dim dReader As OleDbDataReader = Nothing

        Try
            dReader = query.ExecuteReader()
            If (dReader.HasRows) Then
                If (dReader.Read) Then
                    result = dReader.GetString(0)
                End If
            End If
        Catch ex As Exception
        End Try
        If dReader IsNot Nothing Then dReader.Close()

        DBCon.Close()
        Return result
    End Function

    ''' <summary>
    ''' Returns the visits whose screenshot is marked complete (boPictureCompleted=yes) between two
    ''' dates, oldest first. Both bounds are parsed with CDate under the current culture and then
    ''' written as Access #MM/dd/yyyy HH:mm:ss# literals in the invariant culture, so the SQL does
    ''' not depend on regional settings. Errors are written to the console and leave an empty
    ''' DataSet.
    ''' </summary>
    Public Shared Function GetVisitedSites(datefrom As String, dateto As String) As DataSet
        Dim result As New DataSet()
        Dim dbConnection As New OleDbConnection(g_con_string)
        Try
            dbConnection.Open()

            ' The upper bound is moved 60 seconds later, so a dateto of 12:00:00 becomes 12:01:00
            ' and visits stamped during that last minute are still returned.
            Dim sSQL As String = "SELECT ID, Date, Address FROM VisitedSites WHERE boPictureCompleted=yes and [Date]>=#" & CDate(datefrom).ToString("MM/dd/yyyy HH:mm:ss", CultureInfo.InvariantCulture) & "# and [Date]<=#" & DateAdd("s", 60, dateto).ToString("MM/dd/yyyy HH:mm:ss", CultureInfo.InvariantCulture) & "# order by [Date] asc"

            Dim cmd As New OleDbCommand()
            cmd.Connection = dbConnection
            cmd.CommandType = CommandType.Text
            cmd.CommandText = sSQL
            Dim da As New OleDbDataAdapter(cmd)
            da.Fill(result)
        Catch ex As Exception
            Console.Write(ex.ToString())
        Finally
            If (dbConnection.State = ConnectionState.Open) Then
                dbConnection.Close()
            End If
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Inserts a new VisitedSites row and returns its ID, or -1 if anything throws. Qty starts at
    ''' 1, both date columns get now(), the two completion flags are set to 1 and Zoom is set to
    ''' 100. AscText and sDescription go inside quotes as given, so the caller must have doubled
    ''' their apostrophes already.
    ''' </summary>
    Public Shared Function InsertVisitedSites(sAddress As String, lsize As Integer, AscText As String, sDescription As String, sDomain As String) As Integer
        Dim DBCon As New OleDbConnection(g_con_string)
        Try
            DBCon.Open()
            ' An empty description is stored as a single space, so the Description column never
            ' receives a zero-length string.
            If sDescription.Length = 0 Then
                sDescription = " "
            End If
            Dim sCmd1 As String = "INSERT INTO VisitedSites(Address,[Date], Qty, DateOfSizeEstimation, AscText, Description, [Domain], boPictureCompleted, boAscTextCompleted, Zoom) "
            ' Left(sDomain, 250) caps the domain at 250 characters before it is placed in the
            ' statement.
            sCmd1 = sCmd1 & " values('" & sAddress & "', now(), 1, now(), '" & AscText & "', '" & sDescription & "', '" & Left(sDomain, 250) & "', 1, 1, 100)"

            ' Max(id) is the highest ID in the table. It matches the row just inserted only while
            ' no other insert reaches the same database between the two commands.
            Dim sCmd2 As String = "Select Max(id) As LastID from visitedSites"
            Dim id As Integer = 0

            Dim DBCmd = New OleDbCommand()
            DBCmd.Connection = DBCon
            DBCmd.CommandType = CommandType.Text
            DBCmd.CommandText = sCmd1
            DBCmd.ExecuteNonQuery()
            DBCmd.CommandText = sCmd2
            id = CInt(DBCmd.ExecuteScalar())

            If (DBCon.State = ConnectionState.Open) Then
                DBCon.Close()
            End If
            DBCmd.Dispose()
            Return id

        Catch ex As Exception
            Console.Write(ex.ToString())
        Finally
            If (DBCon.State = ConnectionState.Open) Then
                DBCon.Close()
            End If
        End Try

        ' Reached only after an exception was caught; a successful path has already returned the
        ' new ID.
        Return -1
    End Function

    Public Shared Function IsUrlAd(url As String) As Boolean
        Dim result As Boolean = False
        Dim dbConnection As OleDbConnection = Nothing
        Try
            dbConnection = New OleDbConnection(g_con_string)
            dbConnection.Open()

            Dim domain = CleanAddress(url)
            ' The pattern is the stored name followed by '%', so a row matches when the cleaned
            ' address starts with that name. For example, a name of "ads.host" matches
            ' "ads.host/banner".
            Dim sSQL As String = "select * from IgnoreSites where '" & domain & "' like + name + '%';"
            Dim command As OleDbCommand = New OleDbCommand(sSQL, dbConnection)
            Dim reader As OleDbDataReader = command.ExecuteReader()
            result = reader.HasRows
            reader.Close()
            dbConnection.Close()

            ' The hosts database uses its own connection string and is opened only when
            ' IgnoreSites gave no match, so a hit in the first table skips the second query.
            If (Not result) Then
                dbConnection = New OleDbConnection(g_con_string_hosts)
                dbConnection.Open()
                If (dbConnection.State = ConnectionState.Open) Then
                    sSQL = "select * from Hosts where '" & domain & "' like + [address] + '%';"
                    command = New OleDbCommand(sSQL, dbConnection)
                    reader = command.ExecuteReader()
                    result = reader.HasRows
                    reader.Close()
                    dbConnection.Close()
                End If
            End If
        Catch ex As Exception
        Finally
            If (dbConnection IsNot Nothing AndAlso dbConnection.State = ConnectionState.Open) Then
                dbConnection.Close()
            End If
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Records a visit to a domain in VisitedDomains. It inserts a row with Qty 1 for a new domain;
    ''' for a known domain it updates the row only when its stored Date is more than 150 seconds
    ''' away from now. It returns True when a row was inserted or updated, and False when the update
    ''' was skipped or an error occurred.
    ''' </summary>
    Public Shared Function InsertOrUpdateVisitedDomains(sDomain As String, sDescription As String) As Boolean
        Dim DBCon As New OleDbConnection(g_con_string)
        Try
            DBCon.Open()

            'проверяем есть ли уже такой домен в БД
            Dim sCmd As String = "SELECT count(*) as cnt FROM VisitedDomains WHERE [Domain] ='" & sDomain & "'"
            Dim DBCmd = New OleDbCommand()
            DBCmd.Connection = DBCon
            DBCmd.CommandType = CommandType.Text
            DBCmd.CommandText = sCmd
            Dim DBReader = DBCmd.ExecuteReader()
            Dim cnt As Integer = 0
            ' count(*) always returns exactly one row, so the loop reads that single value.
            While DBReader.Read()
                cnt = CInt(DBReader(0))
            End While
            DBReader.Close()

            'если домен уже есть в БД делаем апдейт
            If cnt > 0 Then
                'проверяем прошло уже 2-3 минуты, чтобы не делать обновления для сраиц с дин контентом
                sCmd = "SELECT count(*) as cnt FROM VisitedDomains WHERE [Domain] ='" & sDomain & "' AND Abs(DATEDIFF('s',[Date], now())) > 150"
                Dim DBCmd1 = New OleDbCommand()
                DBCmd1.Connection = DBCon
                DBCmd1.CommandType = CommandType.Text
                DBCmd1.CommandText = sCmd
                DBReader = DBCmd1.ExecuteReader()
                Dim cnt2 As Integer = 0
                While DBReader.Read()
                    cnt2 = CInt(DBReader(0))
                End While
                DBReader.Close()
                If cnt2 > 0 Then
                    ' The WHERE clause matches on Domain only, so every row holding that domain
                    ' receives the new date, count and description.
                    Dim sCmd1 As String = "UPDATE VisitedDomains SET [Date]=now(), Qty=Qty+1, Description='" & sDescription & "' WHERE [Domain] ='" & sDomain & "'"
                    DBCmd1.CommandText = sCmd1
                    DBCmd1.ExecuteNonQuery()
                    If (DBCon.State = ConnectionState.Open) Then
                        DBCon.Close()
                    End If
                    DBCmd1.Dispose()
                    Return True
                Else
                    Return False
                End If

            Else
                Dim sCmd2 As String = "INSERT INTO VisitedDomains([Domain],[date], Qty, Description) values('" & sDomain & "', now(), 1, '" & sDescription & "')"
                Dim DBCmd2 = New OleDbCommand()
                DBCmd2.Connection = DBCon
                DBCmd2.CommandType = CommandType.Text
                DBCmd2.CommandText = sCmd2
                DBCmd2.ExecuteNonQuery()
                If (DBCon.State = ConnectionState.Open) Then
                    DBCon.Close()
                End If
                DBCmd2.Dispose()
                Return True
            End If
        Catch ex As Exception
            Console.Write(ex.ToString())
            Return False
        Finally
            If (DBCon.State = ConnectionState.Open) Then
                DBCon.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the screenshot permission stored for the domain of sAddress, or 0 when nothing
    ''' applies. An exact match in AllowHttpsScreenshots is checked first; a pattern match in
    ''' AllowHttpsScreenshots_Like is used only when there is no exact row. On Error sends any
    ''' runtime error, such as a failed conversion, to NotAllowed, which also returns 0.
    ''' </summary>
    Public Shared Function iScreenshotIsAllowed(sAddress) As Integer
            On Error GoTo NotAllowed

            If (sAddress = "") Then Return 0

            Dim domain = GetUrlParts(sAddress)

            If (domain.Length > 0) Then
                Dim iResult = 0
                Dim ds As DataSet
                Dim dt As DataTable

                Dim sSQL = "select AllowHttpsScreenshots from AllowHttpsScreenshots" & " where [Domain]='" & domain & "'"
                ds = GetDataSet(sSQL)
                ' recordCount returns 0 when GetDataSet failed and produced no table, so a
                ' database error falls through to the next lookup instead of throwing.
                If (recordCount(ds) > 0) Then
                    dt = ds.Tables(0)
                    If (Not String.IsNullOrEmpty(dt.Rows(0)("AllowHttpsScreenshots"))) Then
                        Return dt.Rows(0)("AllowHttpsScreenshots")
                    Else
                        Return 0
                    End If
                End If

                ' Here the stored domain is wrapped in '%' on both sides, so a row matches when
                ' its domain occurs anywhere inside the looked-up domain. For example, a stored
                ' "host" matches "cdn.host.net".
                sSQL = "SELECT * from AllowHttpsScreenshots_Like" & " where '" & domain & "' like '%' + [domain] + '%';"
                ds = GetDataSet(sSQL)
                If (recordCount(ds) > 0) Then
                    dt = ds.Tables(0)
                    If (Not dt.Rows(0).IsNull("AllowHttpsScreenshots")) Then
                        Return dt.Rows(0)("AllowHttpsScreenshots")
                    Else
                        Return 0
                    End If
                End If
                ' iResult is never changed after its declaration, so this returns 0 when neither
                ' table has a matching row.
                Return iResult
            Else
                Return 0
            End If
NotAllowed:
            Return 0
    End Function

    Public Shared Sub SaveVisitedSite(webView As EO.WebBrowser.WebView, addressURL As String, sDescription As String, sDomain As String)
        ' The description is trimmed, cut to 250 characters and only then has its apostrophes
        ' doubled, so the final text can be longer than 250 characters when it contains
        ' apostrophes.
        sDescription = Trim(sDescription)
        sDescription = sDescription.Substring(0, Math.Min(sDescription.Length, 250))
        sDescription = Replace(sDescription, "'", "''")
        If Len(sDescription) = 0 Then
            sDescription = ""
        End If

        If addressURL Like "*blank.html" Or Len(addressURL) > 250 Or InStr(addressURL, "#") > 0 Then
            Exit Sub
        End If
        If addressURL = "" Or CBool(addressURL Like "*blank.html") Then Exit Sub
        If LCase(addressURL) = "www." Then Exit Sub

        Dim bConnIsHttps As Boolean = (Left(addressURL, Len("https://")) = "https://")

        Dim iScreenshotStatus = iScreenshotIsAllowed(addressURL)

        addressURL = common.CleanAddress(addressURL)

        ' One trailing slash is dropped, so "site.com/" and "site.com" look up and update the same
        ' row.
        If (Right(addressURL, 1) = "/") Then addressURL = addressURL.Substring(0, Len(addressURL) - 1)

        If addressURL = "" Then Exit Sub
        addressURL = addressURL.Substring(0, Math.Min(addressURL.Length, 250))



        Dim AscText As String = webView.GetText
        ' For strings, > "" is True for any non-empty text, so only pages that returned text get
        ' the quote header. For example, text Hi from a.com becomes Quote from a.com :" followed
        ' by a new line and Hi".
        If AscText > "" Then
            AscText = "Quote from " & addressURL & " :" & Chr(34) & vbNewLine & AscText & Chr(34)
        End If
        AscText = Replace(AscText, "'", "''")
        ' An empty text is stored as a single space, the same rule InsertVisitedSites applies to
        ' an empty description.
        If AscText = "" Then AscText = " "

        ' An existing row goes through UpdateVisitedSites, which changes it only if it was last
        ' touched more than 150 seconds ago. Otherwise a new row is inserted.
        Dim iID = Database.GetVisitedSitesID(addressURL)
        Dim res As Boolean = False
        If iID > 0 Then
            res = UpdateVisitedSites(iID, addressURL, 0, AscText, sDescription, sDomain)
        Else
            iID = InsertVisitedSites(addressURL, 0, AscText, sDescription, sDomain)
            res = (iID > 0)
        End If
    End Sub

    ''' <summary>
    ''' Writes varValue into the column named varName of Options. With no WHERE clause, every row of
    ''' Options receives the value; GetOptionsVariableValue reads it back from the first row. The
    ''' value is wrapped in double quotes, which Access SQL accepts as a string literal. Errors from
    ''' the update are ignored.
    ''' </summary>
    Public Shared Sub SetOptionsVariableValue(varName As String, varValue As String)
        Dim DBCon As New OleDbConnection(g_con_string)
        DBCon.Open()

        Dim query = New OleDbCommand()
        query.Connection = DBCon
        query.CommandText = "UPDATE Options set " & varName & " = " & Chr(34) & varValue & Chr(34)
        Try
            query.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        DBCon.Close()
    End Sub

    ''' <summary>
    ''' Updates a VisitedSites row by ID only when its Date is more than 150 seconds away from now.
    ''' In that case it sets both dates to now(), adds 1 to Qty and replaces the text, description
    ''' and domain. It returns True only when that update ran; a skipped update or an error gives
    ''' False. AscText and sDescription must already have their apostrophes doubled.
    ''' </summary>
    Public Shared Function UpdateVisitedSites(iID As Integer, sAddress As String, lsize As Integer, AscText As String, sDescription As String, sDomain As String) As Boolean
        Dim DBCon As New OleDbConnection(g_con_string)
        Try
            DBCon.Open()
            'проверяем прошло уже 2-3 минуты, чтобы не делать обновления для сраиц с дин контентом
            Dim sCmd As String = "SELECT count(*) as cnt FROM VisitedSites WHERE id =" & iID.ToString() & " AND Abs(DATEDIFF('s',[Date], now())) > 150"
            Dim DBCmd As New OleDbCommand()
            DBCmd.Connection = DBCon
            DBCmd.CommandType = CommandType.Text
            DBCmd.CommandText = sCmd
            Dim DBReader = DBCmd.ExecuteReader()
            Dim cnt2 As Integer = 0
            While DBReader.Read()
                cnt2 = CInt(DBReader(0))
            End While
            DBReader.Close()
            If cnt2 > 0 Then
                Dim sCmd1 As String = "UPDATE VisitedSites SET [Date]=now(), Qty=Qty+1, DateOfSizeEstimation=now(), AscText='" & AscText & "', Description='" & sDescription & "', [Domain]='" & sDomain & "' WHERE id =" & iID.ToString()
                DBCmd.CommandText = sCmd1
                DBCmd.ExecuteNonQuery()
                If (DBCon.State = ConnectionState.Open) Then
                    DBCon.Close()
                End If
                DBCmd.Dispose()
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Console.Write(ex.ToString())
            Return False
        Finally
            If (DBCon.State = ConnectionState.Open) Then
                DBCon.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Runs a statement and returns the number of rows it affected. An error is written to the
    ''' console and gives 0, the same value as a statement that matched no rows.
    ''' </summary>
    Public Shared Function executeNonQuery(sQueryNeedUpd As String) As Integer
        Dim DBCon As New OleDbConnection(g_con_string)
        Try
            DBCon.Open()
            Dim DBCmd As New OleDbCommand()
            DBCmd.Connection = DBCon
            DBCmd.CommandType = CommandType.Text
            DBCmd.CommandText = sQueryNeedUpd
            Dim id As Integer
            id = DBCmd.ExecuteNonQuery()
            If (DBCon.State = ConnectionState.Open) Then
                DBCon.Close()
            End If
            DBCmd.Dispose()
            Return id
        Catch ex As Exception
            Console.Write(ex.ToString())
            Return 0
        Finally
            DBCon.Close()
        End Try
    End Function
    ''' <summary>
    ''' Returns True when every character of pText lies between "0" and "9". An empty string gives
    ''' True because the loop never runs; "12a" gives False when the check reaches the third
    ''' character.
    ''' </summary>
    Public Shared Function AllDigits(pText As String) As Boolean
        Dim vChar As String
        AllDigits = True
        For i = 1 To Len(pText)
            vChar = Mid(pText, i, 1)
            If vChar < "0" Or vChar > "9" Then
                AllDigits = False
                Exit For
            End If
        Next
    End Function
    Public Shared Function CleanAddress(sAddress As String) As String
        If sAddress = "" Then Return ""

        sAddress = Trim(sAddress)
        sAddress = Replace(sAddress, "http://", "")
        sAddress = Replace(sAddress, "https://", "")
        sAddress = Replace(sAddress, "www.", "")
        sAddress = Replace(sAddress, "ftp://", "")
        If (Right(sAddress, 1) = "/" And Len(sAddress) > 1) Then
            sAddress = Left(sAddress, Len(sAddress) - 1)
        End If
        sAddress = Replace(sAddress, "'", "''")
        Return sAddress
    End Function
    ''' <summary>
    ''' The only rule checked is that the text contains no space; any other text, including an empty
    ''' string, gives True.
    ''' </summary>
    Public Function IsDomainCorrect(url As String) As Boolean
        Dim result As Boolean = True

        If url.Contains(" ") Then
            result = False
        End If

        Return result
    End Function

    ''' <summary>
    ''' Fills the panel with up to 50 radio buttons named from ReferencesSource, ordered by
    ''' SortOrderForSearch; FillPanel3 lists the same names ordered by SortOrderForReferences.
    ''' </summary>
    Public Sub FillPanel1(panel As StackPanel)
        Dim SearchQuery = "SELECT TOP 50 [Name] FROM [ReferencesSource] ORDER BY SortOrderForSearch"
        FillPanelWithRadios(panel, SearchQuery)
    End Sub
    ''' <summary>
    ''' Check-box version of the list. Clicks go to onCheckedChanged, which makes the boxes
    ''' exclusive only when the panel is named "panel1".
    ''' </summary>
    Public Sub FillPanel2(panel As StackPanel)

        If DBCon.State = ConnectionState.Open Then DBCon.Close()
        DBCon.Open()

        DBCmd = New OleDbCommand("SELECT TOP 50 [Name] FROM [ReferencesSource] ORDER BY SortOrderForSearch", DBCon)
        DBReader = DBCmd.ExecuteReader
        While DBReader.Read

            Dim cb As New CheckBox
            AddHandler cb.Click, AddressOf onCheckedChanged
            ' Tag and Content both hold the source name, so handlers can read the name from either
            ' property.
            cb.Tag = DBReader.GetValue(0)
            cb.Content = DBReader.GetValue(0)
            panel.Children.Add(cb)
        End While
        DBCon.Close()
    End Sub
    Public Sub FillPanel3(panel As StackPanel)

        Dim SearchQuery = "SELECT TOP 50 [Name] FROM [ReferencesSource] ORDER BY SortOrderForReferences"
        FillPanelWithRadios(panel, SearchQuery)

    End Sub
    ''' <summary>
    ''' Adds one RadioButton per row of the query's first column, each wired to onRadioChanged. The
    ''' query must return the display name in column 0.
    ''' </summary>
    Public Sub FillPanelWithRadios(panel As StackPanel, query As String)
        If DBCon.State = ConnectionState.Open Then DBCon.Close()
        DBCon.Open()

        DBCmd = New OleDbCommand(query, DBCon)
        DBReader = DBCmd.ExecuteReader
        While DBReader.Read

            Dim cb As New RadioButton
            AddHandler cb.Click, AddressOf onRadioChanged
            cb.Tag = DBReader.GetValue(0)
            cb.Content = DBReader.GetValue(0)
            ' Adds 6 to the left margin and 8 to the top margin, keeping the other two sides as
            ' they are.
            cb.Margin = New Thickness(cb.Margin.Left + 6, cb.Margin.Top + 8, cb.Margin.Right, cb.Margin.Bottom)
            panel.Children.Add(cb)
        End While
        DBCon.Close()
    End Sub

    ''' <summary>
    ''' For check boxes in the panel named "panel1", makes the clicked box the only checked one and
    ''' gives it bold text. Every other child is cast to CheckBox, so that panel must contain only
    ''' check boxes. Matching is done on Content, so two boxes with the same name both stay checked.
    ''' When a click unchecks the box, all boxes end up unchecked and in normal weight.
    ''' </summary>
    Private Sub onCheckedChanged(sender As Object, e As EventArgs)
        Dim changedCheckBox As CheckBox = CType(sender, CheckBox)
        Dim changedCheckBoxParentPanel As StackPanel = CType(changedCheckBox.Parent, StackPanel)

        If (changedCheckBoxParentPanel.Name = "panel1") Then
            For i = 0 To changedCheckBoxParentPanel.Children.Count - 1
                Dim curCheckBox As CheckBox = changedCheckBoxParentPanel.Children(i)
                If (curCheckBox.IsChecked And curCheckBox.Content = changedCheckBox.Content) Then
                    'do nothing
                Else
                    curCheckBox.IsChecked = False
                    curCheckBox.FontWeight = FontWeights.Normal
                End If
            Next
        Else

        End If
        If changedCheckBox.IsChecked Then
            changedCheckBox.FontWeight = FontWeights.Bold
        Else
            changedCheckBox.FontWeight = FontWeights.Normal
        End If
    End Sub
    ''' <summary>
    ''' In WPF, radio buttons without a GroupName that share a parent already uncheck one another.
    ''' For the panel named "panel3" this loop also unchecks the others and sets them back to normal
    ''' weight, and the clicked button is shown bold while it is checked.
    ''' </summary>
    Private Sub onRadioChanged(sender As Object, e As EventArgs)
        Dim changedCheckBox As RadioButton = CType(sender, RadioButton)
        Dim changedCheckBoxParentPanel As StackPanel = CType(changedCheckBox.Parent, StackPanel)

        If (changedCheckBoxParentPanel.Name = "panel3") Then
            For i = 0 To changedCheckBoxParentPanel.Children.Count - 1
                Dim curCheckBox As RadioButton = changedCheckBoxParentPanel.Children(i)
                If (curCheckBox.IsChecked And curCheckBox.Content = changedCheckBox.Content) Then
                    'do nothing
                Else
                    curCheckBox.IsChecked = False
                    curCheckBox.FontWeight = FontWeights.Normal
                End If
            Next
        End If
        If changedCheckBox.IsChecked Then
            changedCheckBox.FontWeight = FontWeights.Bold
        Else
            changedCheckBox.FontWeight = FontWeights.Normal
        End If
    End Sub

    ''' <summary>
    ''' Fills a new DataTable from the query through the shared connection and returns it; the
    ''' adapter and the table are also left in the public DBDA and DBDT fields. Any error gives
    ''' Nothing, so callers must check for it before reading rows.
    ''' </summary>
    Public Function SelectDt(ByVal query As String) As DataTable
        Try
            If DBCon.State = ConnectionState.Open Then DBCon.Close()
            DBCon.Open()
            DBCmd = New OleDbCommand(query, DBCon)
            DBDT = New DataTable
            DBDA = New OleDbDataAdapter(DBCmd)
            DBDA.Fill(DBDT)
            DBCon.Close()

            Return DBDT
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Adapter and table from the most recent SelectDt call, replaced on each call.
    ''' </summary>
    Public DBDA As OleDbDataAdapter
    Public DBDT As DataTable
    Public Params As New List(Of OleDbParameter)

    ''' <summary>
    ''' Looks up the search URL template for a ReferencesSource name. When no row exists or the
    ''' Query value is empty, it resets the caller's engineName to "Google" through ByRef and
    ''' returns g_searchInGoogle, so the name and the template always describe the same engine.
    ''' </summary>
    Public Function GetSearchEngineQueryString(ByRef engineName As String) As String
        Dim queryString As String = ""
        Dim tmp = SelectQuery("SELECT [Query] FROM [ReferencesSource] WHERE ([Name] = '" & engineName & "')")
        If tmp IsNot Nothing Then
            queryString = CStr(tmp)
        End If
        If queryString = "" Then
            engineName = "Google"
            queryString = g_searchInGoogle
        End If
        Return queryString
    End Function

    ''' <summary>
    ''' Loads the selected search engine and references source from Options into globals, then
    ''' resolves each one to its query string. A missing option falls back to "Google", and
    ''' GetSearchEngineQueryString may change either name to "Google" as well when its row cannot be
    ''' found.
    ''' </summary>
    Public Sub Fillg_sSearch()
        Dim tmp = SelectQuery("SELECT [g_s_SearchEngine] FROM [Options]")
        If tmp IsNot Nothing Then
            g_s_SearchEngineName = tmp.ToString()
        Else
            g_s_SearchEngineName = "Google"
        End If
        g_s_SearchEngineQueryString = GetSearchEngineQueryString(g_s_SearchEngineName)

        tmp = SelectQuery("SELECT [g_bo_ReferencesQueryString] FROM [Options]")
        If tmp IsNot Nothing Then
            g_s_ReferencesName = tmp.ToString()
        Else
            g_s_ReferencesName = "Google"
        End If
        g_s_ReferencesQueryString = GetSearchEngineQueryString(g_s_ReferencesName)

    End Sub

    ''' <summary>
    ''' Lists every visit as "date : address", newest first. Errors are shown in a message box and
    ''' leave the list as far as it was filled.
    ''' </summary>
    Public Sub FillAdress(ByVal box As ListBox)
        Try
            If DBCon.State = ConnectionState.Open Then DBCon.Close()
            box.Items.Clear()
            DBCon.Open()
            DBCmd = New OleDbCommand("SELECT [Address], [Date] FROM [VisitedSites] ORDER BY [Date] DESC", DBCon)
            DBReader = DBCmd.ExecuteReader
            While DBReader.Read
                box.Items.Add(DBReader.GetValue(1) & " : " & DBReader.GetValue(0))
            End While
            DBCon.Close()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            Return
        End Try
    End Sub

    Public Sub LoadListBox(ByVal SearchQuery As String, ByVal listbox As ListBox, Optional ByVal SortByAdress As Boolean = True, Optional SortByQuanity As Boolean = False, Optional SortByDate As Boolean = False)
        Try

            SearchQuery = Replace(SearchQuery, "www.", "")
            SearchQuery = Replace(SearchQuery, "https://", "")
            SearchQuery = Replace(SearchQuery, "http://", "")
            SearchQuery = Replace(SearchQuery, "ftp://", "")
            SearchQuery = Replace(SearchQuery, "'", "")
            SearchQuery = Replace(SearchQuery, "[", "")
            SearchQuery = Replace(SearchQuery, "]", "")

            listbox.Items.Clear()
            DBCon.Open()

            Dim qStr As String = ""

            If SearchQuery = "" Then
                ' DISTINCT covers Address and Date together, so an address stored at several times
                ' can appear more than once.
                qStr = "SELECT DISTINCT TOP 1000 [Address], Date FROM [VisitedSites] WHERE (Len([Address]) > 0) ORDER BY [Date] DESC"
            Else
                qStr = "SELECT DISTINCT TOP 1000 [Address], Len([Address]) FROM [VisitedSites] WHERE ([Address] Like '%" & SearchQuery & "%') ORDER BY len(Address) asc, Address;"
            End If

            DBCmd = New OleDbCommand(qStr, DBCon)
            DBReader = DBCmd.ExecuteReader
            While DBReader.Read
                listbox.Items.Add(DBReader.GetValue(0))
            End While

            ' The first entry is selected so that the list always has a current item after a
            ' refill.
            listbox.SelectedIndex = 0
            DBCon.Close()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Shows up to 1000 visits as "date : address", newest first. Columns are read by name through
    ''' GetOrdinal, so their order in the SELECT does not matter.
    ''' </summary>
    Public Sub SortByDate(ByVal box As ListBox)
        Try
            If DBCon.State = ConnectionState.Open Then DBCon.Close()
            box.Items.Clear()
            DBCon.Open()
            DBCmd = New OleDbCommand("SELECT TOP 1000 [Address], [Date] FROM [VisitedSites] ORDER BY [Date] DESC", DBCon)
            DBReader = DBCmd.ExecuteReader
            While DBReader.Read
                box.Items.Add(DBReader.GetValue(DBReader.GetOrdinal("Date")) & " : " & DBReader.GetValue(DBReader.GetOrdinal("Address")))
            End While
            DBCon.Close()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Lists up to 1000 different addresses shorter than 60 characters, in alphabetical order.
    ''' </summary>
    Public Sub SortByAddress(ByVal box As ListBox)
        Try
            If DBCon.State = ConnectionState.Open Then DBCon.Close()
            box.Items.Clear()
            DBCon.Open()

            DBCmd = New OleDbCommand("SELECT DISTINCT TOP 1000 [Address] FROM [VisitedSites] WHERE (Len([Address]) < 60) ORDER BY [Address] ASC", DBCon)
            DBReader = DBCmd.ExecuteReader
            While DBReader.Read
                box.Items.Add(DBReader.GetValue(0))
            End While
            DBCon.Close()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Runs a statement on the shared connection and ignores any error, so a caller cannot tell
    ''' whether it succeeded. ParseAndInsertXml and ParseAndInsertXml2 use it to clear their tables.
    ''' </summary>
    Public Sub ActionQuery(query As String)
        Try
            If DBCon.State = ConnectionState.Open Then DBCon.Close()
            DBCon.Open()
            DBCmd = New OleDbCommand(query, DBCon)
            DBCmd.ExecuteNonQuery()
            DBCon.Close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first column of the first row. ExecuteScalar gives Nothing when there are no
    ''' rows and DBNull when the value is null; an error also gives Nothing.
    ''' </summary>
    Public Function SelectQuery(query As String) As Object
        Try
            If DBCon.State = ConnectionState.Open Then DBCon.Close()
            DBCon.Open()
            DBCmd = New OleDbCommand(query, DBCon)

            SelectQuery = DBCmd.ExecuteScalar
            DBCon.Close()

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Downloads the resource at sUrl as a string with WebClient. Network and HTTP errors are not
    ''' caught here; ParseAndInsertXml wraps its call in Try.
    ''' </summary>
    Public Function GetUrlSource(sUrl As String) As String
        Dim wc = New System.Net.WebClient()
        Dim html As String = wc.DownloadString(sUrl)
        Return html
    End Function

    ''' <summary>
    ''' Accepts text whose part before the first space has the form digits/digits/digits, with one
    ''' or two digits, then one or two digits, then four digits. The numbers are not range-checked:
    ''' 99/99/9999 passes, 1/1/99 fails, and any exception gives False.
    ''' </summary>
    Private Function CheckValidDate(date_str As String) As Boolean
        Try
            date_str = date_str.Split(" "c)(0)
            Dim regex As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("^\d{1,2}\/\d{1,2}\/\d{4}$")
            Dim match As Match = regex.Match(date_str)

            If match.Success Then
                Return True
            Else
                Return False
            End If
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the row count of the first table, or 0 when the DataSet is Nothing, has no tables or
    ''' its first table is empty. Tables after the first are not counted.
    ''' </summary>
    Public Shared Function recordCount(ds As System.Data.DataSet) As Integer
        Dim noRecords As [Boolean] = False
        If (IsNothing(ds)) Then
            noRecords = True
        ElseIf (Not ds.Tables.Count > 0) Then
            noRecords = True
        ElseIf (Not ds.Tables(0).Rows.Count > 0) Then
            noRecords = True
        End If

        If (noRecords) Then
            Return 0
        Else
            Return ds.Tables(0).Rows.Count
        End If
    End Function

    ''' <summary>
    ''' OleDb binds parameters by position, so the "?" name is ignored and the values must be given
    ''' in the same order as the ? marks in the query. A Nothing value is sent as DBNull.Value; an
    ''' empty string stays an empty string.
    ''' </summary>
    Private Function CreateCommandWithParameters(query As String, values() As Object) As OleDbCommand
        Dim cmd As New OleDbCommand(query, DBCon)
        For Each value As Object In values
            cmd.Parameters.AddWithValue("?", If(value, DBNull.Value))
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' Runs a parameterised statement on the shared connection and ignores any error, like
    ''' ActionQuery.
    ''' </summary>
    Private Sub ActionQueryWithParameters(query As String, ParamArray values() As Object)
        Try
            If DBCon.State = ConnectionState.Open Then DBCon.Close()
            DBCon.Open()
            DBCmd = CreateCommandWithParameters(query, values)
            DBCmd.ExecuteNonQuery()
            DBCon.Close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Parameterised version of SelectQuery: it returns the first column of the first row, or
    ''' Nothing when there is no row or an error occurs.
    ''' </summary>
    Private Function SelectQueryWithParameters(query As String, ParamArray values() As Object) As Object
        Try
            If DBCon.State = ConnectionState.Open Then DBCon.Close()
            DBCon.Open()
            DBCmd = CreateCommandWithParameters(query, values)

            SelectQueryWithParameters = DBCmd.ExecuteScalar
            DBCon.Close()

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the Ads rows for one window from an XML string and stores a site icon for each
    ''' domain. Input of 100 characters or fewer returns False and changes nothing. Otherwise the
    ''' window's rows are deleted first, and each record is inserted when its icon element is
    ''' reached. A parse error after that point returns False with the rows already deleted or
    ''' inserted left in place.
    ''' </summary>
    Public Function ParseAndInsertXml(XmlSource As String, lngTable As Integer) As Boolean

        Try

            If XmlSource.Length > 100 Then

                'очистка таблиц
                ActionQuery("DELETE FROM Ads WHERE Window = " & lngTable)

                Dim sId As String = String.Empty
                Dim sDomain As String = String.Empty
                Dim sAddress As String = String.Empty
                Dim sDescr As String = String.Empty
                Dim sAddedOn As String = String.Empty
                Dim sQty As String = String.Empty
                Dim sLastAccessed As String = String.Empty
                Dim sZoom As String = String.Empty
                Dim sSmallIcon As String = ""

                ' Loading from a StringReader throws on malformed XML, which the outer Catch turns
                ' into False.
                Dim doc As New XmlDocument()
                Dim sr As New StringReader(XmlSource)
                doc.Load(sr)

                Dim reader As New XmlNodeReader(doc)
                ' ReadElementContentAsString leaves the reader on the node after the element's end
                ' tag. The checks below therefore run in order within one pass, and a record whose
                ' children come as id, Dom, Addr, Desc, AO, Q, LA, Z, icon can be consumed in a
                ' single loop iteration.
                While reader.Read()
                    Select Case reader.NodeType
                        Case XmlNodeType.Element

                            'читаем поля в очередную строку таблицы

                            If reader.Name = "id" Then sId = reader.ReadElementContentAsString()

                            If reader.Name = "Dom" Then sDomain = reader.ReadElementContentAsString.ToLower()

                            If reader.Name = "Addr" Then sAddress = reader.ReadElementContentAsString()

                            If reader.Name = "Desc" Then sDescr = reader.ReadElementContentAsString()

                            If reader.Name = "AO" Then
                                sAddedOn = reader.ReadElementContentAsString()
                                ' An AO value that does not look like d/m/yyyy is stored as an
                                ' empty string rather than rejected; LA is treated the same way.
                                If CheckValidDate(sAddedOn) Then
                                Else
                                    sAddedOn = ""
                                End If
                            End If

                            If reader.Name = "Q" Then
                                sQty = reader.ReadElementContentAsString()
                            End If

                            If reader.Name = "LA" Then
                                sLastAccessed = reader.ReadElementContentAsString()
                                If CheckValidDate(sLastAccessed) Then
                                Else
                                    sLastAccessed = ""
                                End If
                            End If

                            If reader.Name = "Z" Then
                                sZoom = reader.ReadElementContentAsString()
                                ' A non-numeric Z becomes an empty string, so the insert still
                                ' runs for that record.
                                If IsNumeric(sZoom) Then
                                Else
                                    sZoom = ""
                                End If
                            End If

                            ' The icon element, matched in any letter case, ends a record: the Ads
                            ' row is inserted with the values collected so far, and then the icon
                            ' table is checked for the domain. The icon must therefore come after
                            ' the other fields, because anything after it is counted toward the
                            ' next record.
                            If reader.Name.ToLower().Equals("icon") Then
                                sSmallIcon = reader.ReadElementContentAsString()

                                'вставляем строку таблицы
                                ActionQueryWithParameters("INSERT INTO [Ads] ([ID], [Domain], [Address], [Description], [AddedOn], [Qty], [LastAccessed], [Zoom], [Window]) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?)", _
                                            sId, sDomain, sAddress, sDescr, sAddedOn, _
                                            sQty, sLastAccessed, sZoom, lngTable)

                                Dim sDomainLiteral As String = Replace(If(sDomain, ""), "'", "''")
                                Dim sSQL As String = "SELECT * FROM [ReservedWebsiteVisualIdentificator] WHERE ((LCASE([Domain]) = '" & sDomainLiteral & "') OR (LCASE([Domain]) = 'www." & sDomainLiteral & "'))"
                                Dim fExecInsert As Boolean = False, fExecUpdate As Boolean = False

                                'проверяем существует ли сайт
                                Dim iconImage As Drawing.Image = Nothing
                                Dim cls = New clsDB
                                Dim dtSite As DataTable = cls.SelectByQuery(sSQL)

                                'сайта еще нет в таблице - вставляем
                                If (dtSite.Rows.Count = 0) Then
                                    fExecInsert = True
                                Else
                                    'сайт уже есть в таблице, но проверяем нужно ли его обновить
                                    If (DateDiff("d", GlobalVariables.g_dtm_Date_Last_Load_Of_Ads_For_Favorites, Now()) >= 7) Then
                                        fExecUpdate = True
                                    Else
                                        If (dtSite.Rows(0).IsNull("Icon")) Then
                                            fExecUpdate = True
                                        Else
                                            Dim Icon As String = dtSite.Rows(0)("Icon")
                                            If (Icon.StartsWith("‰PNG")) Then
                                                fExecUpdate = True
                                            End If
                                        End If
                                    End If
                                End If

                                If (fExecInsert Or fExecUpdate) Then

                                    Dim sIcon As String = sSmallIcon
                                    ' When the record has no icon URL, the site's /favicon.ico is
                                    ' tried. It is used only if downloading it returns text that
                                    ' is not blank, and a failed download is ignored.
                                    If (String.IsNullOrWhiteSpace(sIcon)) Then
                                        'пробуем загрузить favicon.ico сайта
                                        Dim sFaviconUrl As String = "http://www." & sDomain & "/favicon.ico"
                                        Try
                                            If (Not String.IsNullOrWhiteSpace(GetUrlSource(sFaviconUrl))) Then sIcon = sFaviconUrl
                                        Catch
                                        End Try
                                    End If

                                    If (Not String.IsNullOrWhiteSpace(sIcon)) Then
                                        'можно было бы использовать RestSharp, но достаточно оставить вот этот древний код
                                        Dim tmpFileName As String = System.IO.Path.GetTempFileName()
                                        modMain.DownloadFile(sIcon, tmpFileName)
                                        iconImage = ImageTools.LoadSystemDrawingImageFromFile(tmpFileName)
                                        File.Delete(tmpFileName)
                                    End If

                                    ' The resource image is the fallback, so clsIconIndicator
                                    ' always receives an image.
                                    If (iconImage Is Nothing) Then
                                        iconImage = My.Resources._4.ToBitmap
                                    End If

                                    Dim iconIndicator = New clsIconIndicator()
                                    iconIndicator.Domain = sDomain
                                    iconIndicator.Icon = iconImage
                                    If (fExecInsert) Then
                                        Dim id As Integer = iconIndicator.Insert
                                    ElseIf (fExecUpdate) Then
                                        iconIndicator.Update()
                                    End If
                                End If

                                'сбрасываем значения
                                sId = Nothing
                                sDomain = Nothing
                                sAddress = Nothing
                                sDescr = Nothing
                                sAddedOn = Nothing
                                sQty = Nothing
                                sLastAccessed = Nothing
                                sZoom = Nothing
                            End If
                    End Select
                End While
                Return True
            Else
                Return False
            End If
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds SponsoredGroups and SponsoredGroupsItems from an XML string. Input of 100
    ''' characters or fewer returns False and changes nothing. Otherwise both tables are emptied
    ''' first. A group row is inserted once all eleven group fields hold values, and item rows are
    ''' then inserted for the most recently inserted group.
    ''' </summary>
    Public Function ParseAndInsertXml2(XmlSource As String) As Boolean

        Try

            If XmlSource.Length > 100 Then

                'очистка таблиц
                ActionQuery("DELETE FROM [SponsoredGroups]")
                ActionQuery("DELETE FROM [SponsoredGroupsItems]")

                Dim sName As String = String.Empty
                Dim sG As String = String.Empty
                Dim sMDIWS As String = String.Empty
                Dim sMDIT As String = String.Empty
                Dim sMDIL As String = String.Empty
                Dim sMDIW As String = String.Empty
                Dim sMDIH As String = String.Empty
                Dim sMainT As String = String.Empty
                Dim sMainL As String = String.Empty
                Dim sMainW As String = String.Empty
                Dim sMainH As String = String.Empty
                ' ID of the last inserted group, read back by name. It is never reset, so every
                ' following item is attached to that group until the next group row is inserted.
                Dim sId As Integer

                Dim sId_1 As String = String.Empty
                Dim sZ_1 As String = String.Empty
                Dim sA_1 As String = String.Empty
                Dim sSX_1 As String = String.Empty
                Dim sSY_1 As String = String.Empty

                Dim doc As New XmlDocument()
                Dim sr As New StringReader(XmlSource)
                doc.Load(sr)

                Dim reader As New XmlNodeReader(doc)
                While reader.Read()
                    Select Case reader.NodeType
                        Case XmlNodeType.Element

                            'читаем поля в очередную строку таблицы

                            If reader.Name = "Name" Then sName = reader.ReadElementContentAsString()

                            If reader.Name = "G" Then sG = reader.ReadElementContentAsString()

                            If reader.Name = "MDIWS" Then sMDIWS = reader.ReadElementContentAsString()

                            If reader.Name = "MDIT" Then
                                sMDIT = reader.ReadElementContentAsString()
                                ' Each of the eight size and position fields is blanked when it is
                                ' not numeric. A blank field keeps the group-insert check below
                                ' false, so that group is not inserted until a valid value
                                ' arrives.
                                If IsNumeric(sMDIT) Then
                                Else
                                    sMDIT = ""
                                End If
                            End If

                            If reader.Name = "MDIL" Then
                                sMDIL = reader.ReadElementContentAsString()
                                If IsNumeric(sMDIL) Then
                                Else
                                    sMDIL = ""
                                End If
                            End If

                            If reader.Name = "MDIW" Then
                                sMDIW = reader.ReadElementContentAsString()
                                If IsNumeric(sMDIW) Then
                                Else
                                    sMDIW = ""
                                End If
                            End If

                            If reader.Name = "MDIH" Then
                                sMDIH = reader.ReadElementContentAsString()
                                If IsNumeric(sMDIH) Then
                                Else
                                    sMDIH = ""
                                End If
                            End If

                            If reader.Name = "MainT" Then
                                sMainT = reader.ReadElementContentAsString()
                                If IsNumeric(sMainT) Then
                                Else
                                    sMainT = ""
                                End If
                            End If

                            If reader.Name = "MainL" Then
                                sMainL = reader.ReadElementContentAsString()
                                If IsNumeric(sMainL) Then
                                Else
                                    sMainL = ""
                                End If
                            End If

                            If reader.Name = "MainW" Then
                                sMainW = reader.ReadElementContentAsString()
                                If IsNumeric(sMainW) Then
                                Else
                                    sMainW = ""
                                End If
                            End If

                            If reader.Name = "MainH" Then
                                sMainH = reader.ReadElementContentAsString()
                                If IsNumeric(sMainH) Then
                                Else
                                    sMainH = ""
                                End If
                            End If

                            'вставка строки sponsored-группы
                            If sName <> "" And sG <> "" And sMDIWS <> "" And sMDIT <> "" And sMDIL <> "" And sMDIW <> "" And sMDIH <> "" And sMainT <> "" And sMainL <> "" And sMainW <> "" And sMainH <> "" Then

                                ActionQueryWithParameters("INSERT INTO [SponsoredGroups] ([Name], [G], [MDIWS], [MDIT], [MDIL], [MDIW], [MDIH], [MainT], [MainL], [MainW], [MainH]) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)", _
                                            sName, sG, sMDIWS, sMDIT, _
                                            sMDIL, sMDIW, sMDIH, sMainT, sMainL, sMainW, sMainH)

                                ' The new ID is read back by Name. If several groups share a name,
                                ' ExecuteScalar gives the ID from the first row returned. When the
                                ' lookup returns Nothing, the Integer becomes 0 and the items that
                                ' follow are skipped.
                                sId = SelectQueryWithParameters("SELECT [id] FROM [SponsoredGroups] WHERE ([Name] = ?)", sName)

                                'сбрасываем значения
                                sName = ""
                                sG = ""
                                sMDIWS = ""
                                sMDIT = ""
                                sMDIL = ""
                                sMDIW = ""
                                sMDIH = ""
                                sMainT = ""
                                sMainL = ""
                                sMainW = ""
                                sMainH = ""
                            End If

                            If reader.Name = "Z" Then
                                sZ_1 = reader.ReadElementContentAsString()
                                ' A non-numeric Z defaults to "100" instead of being blanked, so Z
                                ' never holds back an item insert.
                                If IsNumeric(sZ_1) Then
                                Else
                                    sZ_1 = "100"
                                End If
                            End If

                            If reader.Name = "A" Then
                                sA_1 = reader.ReadElementContentAsString()
                            End If

                            If reader.Name = "SX" Then
                                sSX_1 = reader.ReadElementContentAsString()
                                If IsNumeric(sSX_1) Then
                                Else
                                    sSX_1 = ""
                                End If
                            End If

                            If reader.Name = "SY" Then
                                sSY_1 = reader.ReadElementContentAsString()
                                If IsNumeric(sSY_1) Then
                                Else
                                    sSY_1 = ""
                                End If
                            End If

                            'вставка строки sponsored-итема
                            If sId <> 0 And sZ_1 <> "" And sA_1 <> "" And sSX_1 <> "" And sSY_1 <> "" Then

                                ActionQueryWithParameters("INSERT INTO [SponsoredGroupsItems] ([group_id], [Z], [A], [SX], [SY]) VALUES (?, ?, ?, ?, ?)", _
                                            sId.ToString(), sZ_1, sA_1, sSX_1, sSY_1)

                                'сбрасываем значения
                                sZ_1 = ""
                                sA_1 = ""
                                sSX_1 = ""
                                sSY_1 = ""
                            End If

                    End Select
                End While
                Return True
            Else
                Return False
            End If
        Catch
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Lists addresses shorter than 60 characters as "qty : address", highest Qty first and then
    ''' alphabetically. Because ID is part of the DISTINCT list, every row stays separate, so an
    ''' address stored in several rows appears once for each row. Errors are shown in a message box.
    ''' </summary>
    Public Sub SortByDuplicates(ByVal box As ListBox)
        Try
            box.Items.Clear()
            DBCon.Open()
            DBCmd = New OleDbCommand("SELECT DISTINCT TOP 1000 [Address], [Qty], [ID] FROM [VisitedSites] WHERE ((DateDiff('d',Date(),[Date])<=90) And (Len([Address]) < 60)) ORDER BY [Qty] DESC, [Address] ASC", DBCon)
            DBReader = DBCmd.ExecuteReader
            While DBReader.Read
                box.Items.Add(DBReader.GetValue(DBReader.GetOrdinal("Qty")) & " : " & DBReader.GetValue(DBReader.GetOrdinal("Address")))
            End While
            DBCon.Close()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            Return
        End Try
    End Sub

End Class
