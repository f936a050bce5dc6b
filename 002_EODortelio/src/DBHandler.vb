' Keeps browser state in an OLE DB database: visited pages with per-domain counters, named window
' configurations (groups) with their tabs, sponsored groups, site icons and a home group chosen by
' a weekly schedule. Most methods get a command on a newly opened connection from GetCommand, run
' one or more SQL statements built with String.Format after doubling single quotes in text values,
' and close that connection before returning. Errors are caught and handed back through the ByRef
' pError argument, with -1, 0 or Nothing as the return value. SaveConfig, AutoSaveConfig and
' MakeHomeGroup run their statements in one transaction; SaveConfig and AutoSaveConfig roll it
' back through RollBackAndClose when a step fails.
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Linq
Imports System.Text
Imports System.Collections.ObjectModel

Public Class DBHandler

	''' <summary>
	''' Shared field initialized once, when the class is first used, from
	''' GlobalVariables.g_con_string. Assigning a new string to that global later does not change
	''' the value GetCommand uses.
	''' </summary>
	Private Shared m_con_string As String = GlobalVariables.g_con_string
	''' <summary>
	''' Checks if the visited site already exists in the database
	''' </summary>
	''' <param name="url">Searched url</param>
	''' <param name="pError">Thrown exception</param>
	''' <returns>true if exists</returns>
	Private Function CheckSiteExistsInDatabase(url As String, ByRef pError As System.Exception) As Boolean

		' The command comes with its own open connection, which this method closes after the count
		' is read.
		Dim cmd As OleDbCommand = GetCommand(pError)

		' The match is exact equality on the whole address. Doubling quotes keeps an address such
		' as it's.html a valid SQL literal.
		cmd.CommandText = String.Format("SELECT COUNT(*) FROM [VisitedSites] WHERE ([Address] = '{0}')", Replace(url, "'", "''"))

		Dim count As Long = CLng(cmd.ExecuteScalar())
		cmd.Connection.Close()

		' Any positive count means present, and SaveVisitedSite then updates the row instead of
		' inserting one.
		Return (count > 0)
	End Function


	Private Function CheckDomainExistsInDatabase(domain As String, ByRef pError As System.Exception) As Boolean

		Dim cmd As OleDbCommand = GetCommand(pError)

		cmd.CommandText = String.Format("SELECT COUNT(*) FROM [VisitedDomains] WHERE ([Domain] = '{0}')", Replace(domain, "'", "''"))

		' This reads a row count, not Qty, so a domain row whose Qty is 0 or below still counts
		' as present and SaveVisitedSite updates that row.
		Dim count As Long = CLng(cmd.ExecuteScalar())
		cmd.Connection.Close()

		Return count > 0
	End Function

#Region "Config manipulation functions"
	''' <summary>
	''' Returns the GroupID of the group with this exact name. When no row matches, ExecuteScalar
	''' gives Nothing and CLng(Nothing) is 0. An exception also returns 0, with pError set, so only
	''' pError tells a missing name apart from a failure.
	''' </summary>
	Public Function Validate(ByVal pConfigName As String, Optional ByRef pError As System.Exception = Nothing) As Long
		Try
			Dim cmd As OleDbCommand = GetCommand(pError)

			cmd.CommandText = String.Format("SELECT [GroupID] FROM [tblGroup] WHERE ([GroupName] ='{0}')", pConfigName.Replace("'", "''"))

			Dim result As Long = CLng(cmd.ExecuteScalar())
			cmd.Connection.Close()

			Return result
		Catch ex As System.Exception
			pError = ex
			Return 0
		End Try
	End Function

	''' <summary>
	''' Saves visited site
	''' </summary>
	''' <param name="pVisitedSite">Inserted or updated visited site object</param>
	''' <param name="pError">Thrown exception</param>
	''' <returns>Number of inserted or updated records</returns>
	Public Function SaveVisitedSite(ByVal pVisitedSite As VisitedSite, Optional ByRef pError As System.Exception = Nothing) As Long
		Try

			Dim cmd As OleDbCommand = GetCommand(pError)
			Dim result As Long

			' Trimmed and cut to 250 characters before quotes are doubled, so the stored title is
			' at most 250 characters even when the SQL literal is longer.
			Dim title As String = Trim(pVisitedSite.Title)
			title = Left(title, 250)
			title = Replace(title, "'", "''")

			If Len(title) = 0 Then title = ""

			' Convert.ToInt32 rounds to the nearest whole number, with halves going to the even
			' value: 1.5 becomes 2 and 2.5 also becomes 2. The Zoom columns therefore receive
			' whole numbers only.
			Dim zoom As String = Convert.ToInt32(pVisitedSite.ZoomFactor).ToString()
			' Truncation comes before the existence check, so the lookup, update and insert all
			' use the same address. The caller's object is also changed.
			If pVisitedSite.Url.Length > 250 Then
				'safeguard, most probably something was wrong with this visited site, so its address is truncated
				pVisitedSite.Url = pVisitedSite.Url.Substring(0, 250)
			End If
			' CheckSiteExistsInDatabase opens and closes a second connection, while cmd's
			' connection stays open for the writes below.
			If (CheckSiteExistsInDatabase(pVisitedSite.Url, pError)) Then
				' An existing page has Qty raised by one and its date, title and zoom replaced.
				' DateTime.Now is formatted as text in the current culture inside the quotes.
				cmd.CommandText = String.Format("UPDATE [VisitedSites] SET [Qty] = [Qty] + 1, [Date] = '{0}', [Description] = '{1}', [Zoom] = {2} WHERE ([Address] = '{3}')", DateTime.Now, title, zoom, Replace(pVisitedSite.Url, "'", "''"))
				result = cmd.ExecuteNonQuery()
			Else
				' A new page starts at Qty 1 and stores its domain. DeleteVisitedSite later reads
				' that domain to decrement the domain counter.
				cmd.CommandText = String.Format("INSERT INTO [VisitedSites] ([Address], [Date], [Qty], [Description], [Domain], [Zoom]) VALUES ('{0}', '{1}', {2}, '{3}', '{4}', {5})", Replace(pVisitedSite.Url, "'", "''"), DateTime.Now, 1, title, Replace(pVisitedSite.Domain, "'", "''"), zoom)
				result = cmd.ExecuteNonQuery()
			End If

			'Now saving metadata to domain
			If CheckDomainExistsInDatabase(pVisitedSite.Domain, pError) Then
				' Each saved visit adds one to the domain's Qty and overwrites the domain's date,
				' title and zoom with this page's values.
				cmd.CommandText = String.Format("UPDATE [VisitedDomains] SET [Qty] = [Qty] + 1, [Date] = '{0}', [Description] = '{1}', [Zoom] = {2} WHERE ([Domain] = '{3}')", DateTime.Now, title, zoom, Replace(pVisitedSite.Domain, "'", "''"))
			Else
				cmd.CommandText = String.Format("INSERT INTO [VisitedDomains] ([Date], [Domain], [Qty], [Description], [Zoom]) VALUES ('{0}', '{1}', {2}, '{3}', {4})", DateTime.Now, Replace(pVisitedSite.Domain, "'", "''"), 1, title, zoom)
			End If

			' This statement's count replaces the count from the page write. A successful save
			' therefore returns the number of VisitedDomains rows touched.
			result = cmd.ExecuteNonQuery()

			cmd.Connection.Close()

			Return result
		Catch ex As System.Exception
			pError = ex
			' No transaction is used, so statements that ran before the exception stay in the
			' database.
			Return -1
		End Try
	End Function


	Public Function SaveFavicon(ByVal pUrl As String, ByVal pFavicon As System.Drawing.Image, ByVal domain As String) As Boolean
		Dim sql As String = "SELECT * FROM [ReservedWebsiteVisualIdentificator] WHERE ([Domain] = '" + Replace(domain, "'", "''") + "') OR ([Domain] = 'www." + Replace(domain, "'", "''") + "')"
		Dim pDB = New clsDB
		Dim dt = pDB.SelectByQuery(sql)
		If dt.Rows.Count = 0 Then
			Dim path As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\GALNENEX\Dortelio\Icons\FaviconTemp.bmp"
			If pFavicon Is Nothing Then
				' The fallback image is used only on this insert path; the update branch passes
				' pFavicon as it was given.
				pFavicon = My.Resources._4.ToBitmap()
			End If
			Dim c As New clsIconIndicator
			c.Domain = domain
			c.Icon = pFavicon
			' Insert's result is returned here. The update branch returns True without looking at
			' any result from Update.
			Return c.Insert()
		Else
			Dim c As New clsIconIndicator
			c.Domain = domain
			c.Icon = pFavicon
			c.Update()
			Return True
		End If
	End Function

	''' <summary>
	''' Saves a group and its whole tab list in one transaction. pGroupId 0 inserts a tblGroup row
	''' and reads the new id back by name. Any other value updates that row and deletes its tblFrame
	''' rows, so the list replaces the old tabs. Returns the count of the last tab insert; with an
	''' empty list that is 1 after a group insert or 0 after an update. Returns -1 after a rollback.
	''' </summary>
	Public Function SaveConfig(ByVal pConfigGroup As SavedGroup, ByVal pSavedTabList As Collection(Of SavedTab), Optional ByVal pGroupId As Long = 0, Optional ByRef pError As System.Exception = Nothing) As Long
		Dim cmd As OleDbCommand = Nothing
		Try
			cmd = GetCommand(pError)
			' Every statement below shares this transaction, so a failure partway through leaves
			' the earlier group and tabs as they were.
			cmd.Transaction = cmd.Connection.BeginTransaction()


			Dim result As Long

			If (pGroupId = 0) Then
				cmd.CommandText = String.Format("INSERT INTO [tblGroup] ([GroupName], [LLeft], [TTop], [Width], [Height], [WindowState]) VALUES ('{0}', {1}, {2}, {3}, {4}, '{5}')", pConfigGroup.GroupName.Replace("'", "''"), pConfigGroup.Left, pConfigGroup.Top, pConfigGroup.Width, pConfigGroup.Height, pConfigGroup.WindowState)
				result = cmd.ExecuteNonQuery()
				' The new id is found by name. If several groups share the name, ExecuteScalar
				' returns the GroupId of the first row returned.
				cmd.CommandText = String.Format("SELECT [GroupId] FROM [tblGroup] WHERE ([GroupName] = '{0}')", pConfigGroup.GroupName.Replace("'", "''"))

				pGroupId = CLng(cmd.ExecuteScalar())
			Else
				' Dat is set to the current time, and LoadConfig and LoadLastSavedGroup sort on
				' it, newest first. WindowState is not part of this statement.
				cmd.CommandText = String.Format("UPDATE [tblGroup] SET [GroupName] = '{0}', [LLeft] = {1}, [TTop] = {2}, [Width] = {3}, [Height] = {4}, [Dat] = '{5}' WHERE ([GroupId] = {6})", Replace(pConfigGroup.GroupName, "'", "''"), pConfigGroup.Left, pConfigGroup.Top, pConfigGroup.Width, pConfigGroup.Height, DateTime.Now, pGroupId)
				Dim affectedRows As Integer = cmd.ExecuteNonQuery()

				' Old tabs are removed so the loop rebuilds the list exactly. A save with an empty
				' list leaves the group with no tabs.
				cmd.CommandText = String.Format("DELETE FROM [tblFrame] WHERE [GroupId] = {0}", pGroupId)
				affectedRows = cmd.ExecuteNonQuery()
			End If

			' A Nothing list throws here, and the catch returns -1 after a rollback.
			For Each tab As SavedTab In pSavedTabList
				If tab.Url.Length() > 250 Then
					'safeguard, most probably something was wrong with this saved tab, so its address is truncated
					tab.Url = tab.Url.Substring(0, 250)
				End If

				' The invariant culture writes zoom 1.25 as 1.25, never 1,25, so the
				' comma-separated VALUES list keeps one value per column.
				cmd.CommandText = String.Format("INSERT INTO [tblFrame] ([GroupID], [Index], [Zoom], [Address], [ScrollX], [ScrollY]) VALUES ({0}, {1}, {2}, '{3}', {4}, {5})", pGroupId, tab.Idx, tab.ZoomFactor.ToString(System.Globalization.CultureInfo.InvariantCulture), tab.Url.ToString().Replace("'", "''"), tab.ScrollX, tab.ScrollY)
				result = cmd.ExecuteNonQuery()
			Next

			' Commit must come before Close.
			cmd.Transaction.Commit()
			cmd.Connection.Close()

			Return result
		Catch ex As System.Exception
			pError = ex
			' cmd is still Nothing when GetCommand could not open a connection, and
			' RollBackAndClose then does nothing. pError holds the exception caught here.
			RollBackAndClose(cmd)
			Return -1
		End Try
	End Function

	''' <summary>
	''' Like SaveConfig, but the group is found by GroupName instead of by id. It is inserted when
	''' absent; otherwise it is updated, including WindowState, and its tabs are replaced, all in
	''' one transaction. A Nothing tab list saves only the group row.
	''' </summary>
	Public Function AutoSaveConfig(ByVal pConfigGroup As SavedGroup, ByVal pSavedTabList As Collection(Of SavedTab), Optional ByRef pError As System.Exception = Nothing) As Long
		Dim cmd As OleDbCommand = Nothing
		Try
			cmd = GetCommand(pError)
			' groupId is a Short, so a GroupID above 32767 makes CShort throw an
			' OverflowException. The catch turns that into a rollback and -1.
			Dim groupId As Short = 0
			Dim result As Long
			cmd.Transaction = cmd.Connection.BeginTransaction()

			cmd.CommandText = String.Format("SELECT [GroupId] FROM [tblGroup] WHERE ([GroupName] ='{0}')", pConfigGroup.GroupName.Replace("'", "''"))
			' With no matching group, CLng(Nothing) is 0, which selects the insert branch below.
			result = CLng(cmd.ExecuteScalar())
			groupId = CShort(result)

			If (groupId = 0) Then
				cmd.CommandText = String.Format("INSERT INTO [tblGroup] ([GroupName], [LLeft], [TTop], [Width], [Height], [WindowState]) VALUES ('{0}', {1}, {2}, {3}, {4}, '{5}')", pConfigGroup.GroupName.Replace("'", "''"), pConfigGroup.Left, pConfigGroup.Top, pConfigGroup.Width, pConfigGroup.Height, pConfigGroup.WindowState)
				result = cmd.ExecuteNonQuery()
				cmd.CommandText = String.Format("SELECT [GroupId] FROM [tblGroup] WHERE ([GroupName] = '{0}')", pConfigGroup.GroupName.Replace("'", "''"))

				groupId = CType(cmd.ExecuteScalar(), Short)
			Else
				cmd.CommandText = String.Format("UPDATE [tblGroup] SET [GroupName] = '{0}', [LLeft] = {1}, [TTop] = {2}, [Width] = {3}, [Height] = {4}, [Dat] = '{5}', [WindowState] = '{6}' WHERE [GroupID] = {7}", Replace(pConfigGroup.GroupName, "'", "''"), pConfigGroup.Left, pConfigGroup.Top, pConfigGroup.Width, pConfigGroup.Height, DateTime.Now, pConfigGroup.WindowState, groupId)
				Dim affectedRows As Integer = cmd.ExecuteNonQuery()

				cmd.CommandText = String.Format("DELETE FROM [tblFrame] WHERE ([GroupId] = {0})", groupId)
				affectedRows = cmd.ExecuteNonQuery()
			End If

			If Not (pSavedTabList Is Nothing) Then
				For Each tab As SavedTab In pSavedTabList
					If tab.Url.Length() > 250 Then
						'safeguard, most probably something was wrong with this saved tab, so its address is truncated
						tab.Url = tab.Url.Substring(0, 250)
					End If

					' The format #.### keeps at most three decimals: 1.23456 is written as 1.235
					' and 0.5 as .5, and 0 formats as an empty string.
					cmd.CommandText = String.Format("INSERT INTO [tblFrame] ([GroupID], [Index], [Zoom], [Address], [ScrollX], [ScrollY]) VALUES ({0}, {1}, {2}, '{3}', {4}, {5})", groupId, tab.Idx, tab.ZoomFactor.ToString("#.###", System.Globalization.CultureInfo.InvariantCulture), tab.Url.ToString().Replace("'", "''"), tab.ScrollX, tab.ScrollY)
					result = cmd.ExecuteNonQuery()
				Next
			End If

			cmd.Transaction.Commit()
			cmd.Connection.Close()

			' The count of the last tab insert, or the group statement's count when no tabs were
			' written.
			Return result
		Catch ex As System.Exception
			pError = ex
			RollBackAndClose(cmd)
			Return -1
		End Try
	End Function

	''' <summary>
	''' Sets the home flag to 0 on every group and then to -1 on the groups with the given name, in
	''' one transaction. Returns the count of the second update; 0 means no name matched and no
	''' group is left flagged.
	''' </summary>
	Public Function MakeHomeGroup(ByVal pConfigName As String, Optional ByRef pError As System.Exception = Nothing) As Long
		Try

			Dim cmd As OleDbCommand = GetCommand(pError)
			cmd.Transaction = cmd.Connection.BeginTransaction()

			cmd.CommandText = "UPDATE [tblGroup] SET [IsHomeGroup] = 0"
			Dim result As Long = cmd.ExecuteNonQuery()

			cmd.CommandText = String.Format("UPDATE [tblGroup] SET [IsHomeGroup] = -1 WHERE ([GroupName] = '{0}')", pConfigName.Replace("'", "''"))
			result = cmd.ExecuteNonQuery()

			cmd.Transaction.Commit()
			cmd.Connection.Close()

			Return result
		Catch ex As System.Exception
			pError = ex
			Return -1
		End Try

	End Function

	''' <summary>
	''' Renames each group whose name matches exactly. GroupID does not change, so tblFrame rows
	''' keyed by GroupID stay attached. Returns the number of rows renamed; 0 when the old name is
	''' not found.
	''' </summary>
	Public Function RenameConfig(ByVal pConfigName As String, ByVal pConfigNewName As String, Optional ByRef pError As System.Exception = Nothing) As Long
		Try
			Dim cmd As OleDbCommand = GetCommand(pError)

			cmd.CommandText = String.Format("UPDATE [tblGroup] SET [GroupName] = '{0}' WHERE ([GroupName] = '{1}')", pConfigNewName.Replace("'", "''"), pConfigName.Replace("'", "''"))
			Dim result As Long = cmd.ExecuteNonQuery()
			cmd.Connection.Close()

			Return result
		Catch ex As System.Exception
			pError = ex
			Return -1
		End Try
	End Function

	''' <summary>
	''' Lists groups newest first by Dat, one SavedGroup per row. The Preset &lt;&gt; 1 test also
	''' drops rows whose Preset is NULL, since a comparison with NULL is never true in SQL.
	''' </summary>
	Public Function LoadConfig(Optional ByRef pError As System.Exception = Nothing) As ObservableCollection(Of SavedGroup)
		Try
			Dim cmd As OleDbCommand = GetCommand(pError)
			Dim configList As New ObservableCollection(Of SavedGroup)

			cmd.CommandText = "SELECT [Dat], [GroupName], [Password], [WindowState], [LLeft], [TTop], [Width], [Height], [IsHomeGroup] FROM [tblGroup] WHERE ([Preset] <> 1) ORDER BY [Dat] DESC"
			Dim rdr As OleDbDataReader = cmd.ExecuteReader()

			' These locals are declared outside the loop, so a NULL column keeps the previous
			' row's value. Only the first row falls back to the type's default.
			Dim dat As DateTime
			Dim groupName As String = String.Empty
			Dim password As String = String.Empty
			Dim windowState As String = String.Empty
			Dim lLeft As Short
			Dim tTop As Short
			Dim width As Short
			Dim height As Short
			Dim isHomeGroup As Boolean

			While rdr.Read()

				If Not rdr.IsDBNull(0) Then
					dat = rdr.GetDateTime(0)
				End If
				If Not rdr.IsDBNull(1) Then
					groupName = rdr.GetString(1)
				End If
				If Not rdr.IsDBNull(2) Then
					password = rdr.GetString(2)
				End If
				If Not rdr.IsDBNull(3) Then
					windowState = rdr.GetString(3)
				End If
				If Not rdr.IsDBNull(4) Then
					' GetInt16 needs a 16-bit integer column; any other type throws
					' InvalidCastException, and the load returns Nothing.
					lLeft = rdr.GetInt16(4)
				End If
				If Not rdr.IsDBNull(5) Then
					tTop = rdr.GetInt16(5)
				End If
				If Not rdr.IsDBNull(6) Then
					width = rdr.GetInt16(6)
				End If
				If Not rdr.IsDBNull(7) Then
					height = rdr.GetInt16(7)
				End If
				If Not rdr.IsDBNull(8) Then
					isHomeGroup = rdr.GetBoolean(8)
				End If

				password = New String("*"c, password.Length)
				' SavedGroup takes top before left, the reverse of the column order.
				configList.Add(New SavedGroup(dat, groupName, tTop, lLeft, width, height, windowState, isHomeGroup))
			End While

			cmd.Connection.Close()

			Return configList
		Catch ex As System.Exception
			pError = ex
			Return Nothing
		End Try
	End Function


	''' <summary>
	''' Reads SponsoredGroups in id order into SavedGroup objects marked IsSponsoredGroup, each with
	''' IsHomeGroup False. Values that are NULL carry over from the previous row, as in LoadConfig.
	''' </summary>
	Public Function LoadSponsoredGroups(Optional ByRef pError As System.Exception = Nothing) As ObservableCollection(Of SavedGroup)
		Try
			Dim cmd As OleDbCommand = GetCommand(pError)

			Dim configList As New ObservableCollection(Of SavedGroup)
			cmd.CommandText = "SELECT [Name], [G], [MDIWS], [MDIL], [MDIT], [MDIW], [MDIH] FROM [SponsoredGroups] ORDER BY [id]"
			Dim rdr As OleDbDataReader = cmd.ExecuteReader()

			Dim dat As DateTime
			Dim groupName As String = String.Empty
			Dim windowState As String = String.Empty
			Dim lLeft As Short
			Dim tTop As Short
			Dim width As Short
			Dim height As Short
			While rdr.Read()

				If Not rdr.IsDBNull(rdr.GetOrdinal("Name")) Then
					groupName = rdr.GetString(rdr.GetOrdinal("Name"))
				End If
				If Not rdr.IsDBNull(rdr.GetOrdinal("G")) Then
					' The date is the text in column G with the prefix Config Export removed,
					' parsed by CDate in the current culture. Text that does not parse throws, and
					' the whole load returns Nothing.
					dat = CDate(rdr.GetString(rdr.GetOrdinal("G")).Replace("Config Export ", ""))
				End If
				If Not rdr.IsDBNull(rdr.GetOrdinal("MDIWS")) Then
					windowState = rdr.GetString(rdr.GetOrdinal("MDIWS"))
				End If
				If Not rdr.IsDBNull(rdr.GetOrdinal("MDIL")) Then
					' GetValue with CType accepts any numeric column type here; a value outside
					' -32768 to 32767 throws.
					lLeft = CType(rdr.GetValue(rdr.GetOrdinal("MDIL")), Short)
				End If
				If Not rdr.IsDBNull(rdr.GetOrdinal("MDIT")) Then
					tTop = CType(rdr.GetValue(rdr.GetOrdinal("MDIT")), Short)
				End If
				If Not rdr.IsDBNull(rdr.GetOrdinal("MDIW")) Then
					width = CType(rdr.GetValue(rdr.GetOrdinal("MDIW")), Short)
				End If
				If Not rdr.IsDBNull(rdr.GetOrdinal("MDIH")) Then
					height = CType(rdr.GetValue(rdr.GetOrdinal("MDIH")), Short)
				End If
				configList.Add(New SavedGroup(dat, groupName, tTop, lLeft, width, height, windowState, False))
				' Sets the flag on the item just added.
				configList(configList.Count - 1).IsSponsoredGroup = True
			End While
			cmd.Connection.Close()

			Return configList
		Catch ex As System.Exception
			pError = ex
			Return Nothing
		End Try
	End Function
	''' <summary>
	''' Loads visited pages newest first. Values that are NULL carry over from the previous row.
	''' </summary>
	Public Function LoadVisitedSites(Optional ByRef pError As System.Exception = Nothing) As ObservableCollection(Of VisitedSite)
		Try
			Dim cmd As OleDbCommand = GetCommand(pError)
			Dim visitedSitesList As New ObservableCollection(Of VisitedSite)

			cmd.CommandText = "SELECT [ID], [Address], [Date], [Description], [Zoom] FROM [VisitedSites] ORDER BY [Date] DESC"
			Dim rdr As OleDbDataReader = cmd.ExecuteReader()

			Dim id As Long
			Dim address As String = String.Empty
			Dim Dat As DateTime
			Dim description As String = New String("")
			Dim zoom As Double = 0
			While rdr.Read()

				If Not rdr.IsDBNull(rdr.GetOrdinal("ID")) Then
					id = CType(rdr.GetValue(rdr.GetOrdinal("ID")), Long)
				End If
				If Not rdr.IsDBNull(rdr.GetOrdinal("Address")) Then
					address = rdr.GetString(rdr.GetOrdinal("Address"))
				End If
				If Not rdr.IsDBNull(rdr.GetOrdinal("Date")) Then
					Dat = rdr.GetDateTime(rdr.GetOrdinal("Date"))
				End If
				If Not rdr.IsDBNull(rdr.GetOrdinal("Description")) Then
					description = rdr.GetString(rdr.GetOrdinal("Description"))
				End If
				If Not rdr.IsDBNull(rdr.GetOrdinal("Zoom")) Then
					zoom = CType(rdr.GetValue(rdr.GetOrdinal("Zoom")), Double)
				End If
				' Zoom is read as Double and converted to Decimal. The Domain column is not
				' selected, and the last constructor argument is an empty string.
				visitedSitesList.Add(New VisitedSite(id, address, description, CType(zoom, Decimal), Dat, ""))
			End While

			cmd.Connection.Close()
			Return visitedSitesList
		Catch ex As System.Exception
			pError = ex
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Chooses the schedule slot for now: day counts Monday as 1, and hours is one of eight
	''' three-hour blocks numbered 1 to 8. At 14:30 on a Wednesday, day is 3 and hours is Fix(14 /
	''' 3) + 1 = 5; 00:00 to 02:59 is block 1 and 21:00 to 23:59 is block 8.
	''' </summary>
	Public Function LoadHomeGroup(ByRef pTabList As Collection(Of SavedTab), ByRef pSearchList As Collection(Of String), ByRef errorMessage As String, Optional ByRef pError As System.Exception = Nothing) As String
		Return LoadHomeGroupDB(String.Format("SELECT TOP 1 [Address], [tag] FROM [HomePagesSchedule] WHERE (([day] = {0}) And ([hours] = {1}))", Weekday(DateTime.Now, FirstDayOfWeek.Monday).ToString(), CInt(Fix(CDbl(DateTime.Now.ToString("HH")) / 3)) + 1), pTabList, pSearchList, errorMessage, pError)
	End Function

	Public Function LoadSavedGroup(ByVal pGroupName As String, ByRef pSavedTabList As Collection(Of SavedTab), Optional ByRef pError As System.Exception = Nothing) As SavedGroup
		Return LoadSavedGroupDB(String.Format("SELECT TOP 1 [Dat], [GroupName], [Password], [WindowState], [LLeft], [TTop], [Width], [Height], [IsHomeGroup] FROM [tblGroup] WHERE ([GroupName] = '{0}')", Replace(pGroupName, "'", "''")), pSavedTabList, pError)
	End Function

	''' <summary>
	''' Picks the group with the latest Dat among those not named Auto Save.
	''' </summary>
	Public Function LoadLastSavedGroup(ByRef pSavedTabList As Collection(Of SavedTab), Optional ByRef pError As System.Exception = Nothing) As SavedGroup
		Return LoadSavedGroupDB("SELECT TOP 1 [Dat], [GroupName], [Password], [WindowState], [LLeft], [TTop], [Width], [Height], [IsHomeGroup] FROM [tblGroup] WHERE ([GroupName] <> 'Auto Save') ORDER BY [Dat] DESC", pSavedTabList, pError)
	End Function

	''' <summary>
	''' Returns the schedule row's Address. It fills pTabs from the table named in the tag, and
	''' pSearch with the Query of each ReferencesSource row named in Options. With no schedule row
	''' it returns an empty string and leaves both lists untouched; on error it returns Nothing.
	''' errorMessage stays set only if no tab with a non-empty address is added.
	''' </summary>
	Private Function LoadHomeGroupDB(ByVal pSQL As String, ByRef pTabs As Collection(Of SavedTab), ByRef pSearch As Collection(Of String), ByRef errorMessage As String, Optional ByRef pError As System.Exception = Nothing) As String
		Dim cmd As OleDbCommand = Nothing
		Try
			cmd = GetCommand(pError)
			Dim address As String = String.Empty
			cmd.CommandText = pSQL

			Dim rdr As OleDbDataReader = cmd.ExecuteReader()

			Dim tags As String()
			tags = New String() {}
			If rdr.HasRows Then
				rdr.Read()
				If Not rdr.IsDBNull(rdr.GetOrdinal("Address")) Then
					address = rdr.GetString(rdr.GetOrdinal("Address"))
				End If
				If Not rdr.IsDBNull(rdr.GetOrdinal("tag")) Then
					' A tag such as tblGroup:7 splits into tblGroup and 7. A NULL tag leaves the
					' array empty, so tags(0) throws, and the method returns Nothing.
					tags = rdr.GetString(rdr.GetOrdinal("tag")).Split(":".ToCharArray()(0)) '0 - table, 1 - id
				End If
				pTabs = New Collection(Of SavedTab)
				errorMessage = ""
				If (rdr.HasRows) Then
					' The reader must be closed before cmd runs another query on the same
					' connection.
					rdr.Close()

					If tags(0) = "Favorites" Then
						LoadFavoritesPages(pTabs, tags(1), cmd, errorMessage)
					Else
						If tags(0) = "tblGroup" Then
							' OLE DB parameters are positional, so the name ? is only a
							' placeholder. CInt throws when the id part is not numeric.
							cmd.CommandText = "SELECT [tf].[Address], [tf].[Zoom], [tf].[ScrollX], [tf].[ScrollY] FROM [tblGroup] [tg] INNER JOIN [tblFrame] [tf] ON [tg].[GroupID] = [tf].[GroupID] WHERE ([tg].[GroupID] = ?)"
							cmd.Parameters.Clear()
							cmd.Parameters.AddWithValue("?", CInt(tags(1)))
							errorMessage = "Scheduled Home Group refers to the non-existent Configuration. Do you wish to open a blank page instead?"
						End If
						If tags(0) = "VisitedSites" Then
							cmd.CommandText = "SELECT [Address] FROM [VisitedSites] WHERE ([id] = ?)"
							cmd.Parameters.Clear()
							cmd.Parameters.AddWithValue("?", CInt(tags(1)))
							errorMessage = "Scheduled Home Group refers to the non-existent Configuration. Do you wish to open a blank page instead?"
						End If
						rdr = cmd.ExecuteReader()

						While rdr.Read()


							Dim pAddress As String = ""
							' Defaults for columns a query lacks: the VisitedSites query returns
							' only Address, so those tabs get zoom 100 and scroll 0.
							Dim pZoom As Double = 100
							Dim pXscroll As Short = 0
							Dim pYscroll As Short = 0
							Dim pTitle As String = ""

							If Not rdr.IsDBNull(rdr.GetOrdinal("Address")) Then
								pAddress = rdr.GetString(rdr.GetOrdinal("Address"))
							End If
							If pAddress = "" Then Continue While
							' The FieldCount checks let one loop read both the four-column
							' tblFrame query and the one-column VisitedSites query.
							If rdr.FieldCount > 1 AndAlso Not rdr.IsDBNull(1) Then
								pZoom = CType(rdr.Item(1), Double)
							End If
							If rdr.FieldCount > 2 AndAlso Not rdr.IsDBNull(2) Then
								' A scroll value above 32767 makes CShort throw.
								pXscroll = CShort(CInt(rdr.Item(2)))
							End If
							If rdr.FieldCount > 3 AndAlso Not rdr.IsDBNull(3) Then
								pYscroll = CShort(CInt(rdr.Item(3)))
							End If

							' Every tab here is given index 0.
							pTabs.Add(New SavedTab(0, pAddress, CDec(pZoom), pXscroll, pYscroll))
							errorMessage = ""

						End While
						rdr.Close()
					End If
				End If

				' Parameters left from the tab query are cleared before the search query, which
				' takes none.
				cmd.Parameters.Clear()
				cmd.CommandText = "SELECT [Query] FROM [ReferencesSource] [RS] INNER JOIN [Options] [O] ON (([O].[g_s_ParallelSearch_Name1] = [RS].[Name]) Or ([O].[g_s_ParallelSearch_Name2] = [RS].[Name]))"
				rdr = cmd.ExecuteReader()
				pSearch = New Collection(Of String)

				While rdr.Read()
					If Not rdr.IsDBNull(rdr.GetOrdinal("Query")) Then
						pSearch.Add(CStr(rdr.GetValue(rdr.GetOrdinal("Query"))))
					End If
				End While

			End If
			rdr.Close()

			cmd.Connection.Close()

			Return address
		Catch ex As System.Exception
			pError = ex
			If cmd IsNot Nothing Then cmd.Connection.Close()
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Works on the caller's open command and connection and leaves both open; the caller closes
	''' them. errorMessage is set before the query, and this method never clears it.
	''' </summary>
	Public Sub LoadFavoritesPages(ByRef pTabs As Collection(Of SavedTab), id As String, cmd As OleDbCommand, ByRef errorMessage As String)
		cmd.CommandText = "SELECT * FROM [Favorites] WHERE ([id] = ?)"
		cmd.Parameters.Clear()
		cmd.Parameters.AddWithValue("?", CInt(id))
		errorMessage = "Scheduled Home Group refers to the non-existent Configuration. Do you wish to open a blank page instead?"
		Dim rdr As OleDbDataReader = cmd.ExecuteReader()
		' pTabs is replaced by the list SavedTab.ReadList builds from the Favorites rows.
		pTabs = SavedTab.ReadList(rdr)
		rdr.Close()
	End Sub

	''' <summary>
	''' Runs a one-group query and keeps the last row read as the result. It then loads that group's
	''' tabs by name, in Index order, into pSavedTabList. With no row it returns Nothing and leaves
	''' pSavedTabList as it was.
	''' </summary>
	Private Function LoadSavedGroupDB(ByVal pSQL As String, ByRef pSavedTabList As Collection(Of SavedTab), Optional ByRef pError As System.Exception = Nothing) As SavedGroup
		Try
			Dim cmd As OleDbCommand = GetCommand(pError)
			Dim savedGroup As SavedGroup = Nothing
			cmd.CommandText = pSQL

			Dim rdr As OleDbDataReader = cmd.ExecuteReader()

			Dim dat As DateTime
			Dim groupName As String = String.Empty
			Dim password As String = String.Empty
			Dim windowState As String = String.Empty
			Dim lLeft As Short
			Dim tTop As Short
			Dim width As Short
			Dim height As Short
			Dim isHomeGroup As Boolean

			While rdr.Read()

				If Not rdr.IsDBNull(rdr.GetOrdinal("Dat")) Then dat = rdr.GetDateTime(rdr.GetOrdinal("Dat"))
				If Not rdr.IsDBNull(rdr.GetOrdinal("GroupName")) Then groupName = rdr.GetString(rdr.GetOrdinal("GroupName"))
				If Not rdr.IsDBNull(rdr.GetOrdinal("Password")) Then password = rdr.GetString(rdr.GetOrdinal("Password"))
				If Not rdr.IsDBNull(rdr.GetOrdinal("WindowState")) Then windowState = rdr.GetString(rdr.GetOrdinal("WindowState"))
				If Not rdr.IsDBNull(rdr.GetOrdinal("LLeft")) Then lLeft = rdr.GetInt16(rdr.GetOrdinal("LLeft"))
				If Not rdr.IsDBNull(rdr.GetOrdinal("TTop")) Then tTop = rdr.GetInt16(rdr.GetOrdinal("TTop"))
				If Not rdr.IsDBNull(rdr.GetOrdinal("Width")) Then width = rdr.GetInt16(rdr.GetOrdinal("Width"))
				If Not rdr.IsDBNull(rdr.GetOrdinal("Height")) Then height = rdr.GetInt16(rdr.GetOrdinal("Height"))
				If Not rdr.IsDBNull(rdr.GetOrdinal("IsHomeGroup")) Then isHomeGroup = rdr.GetBoolean(rdr.GetOrdinal("IsHomeGroup"))

				password = New String("*"c, password.Length)
				savedGroup = New SavedGroup(dat, groupName, tTop, lLeft, width, height, windowState, isHomeGroup)

			End While
			' HasRows stays True after the rows have been read, so it tells whether savedGroup was
			' set.
			If rdr.HasRows Then
				rdr.Close()
				' Tabs are looked up by group name, so groups that share a name have their frames
				' returned together.
				cmd.CommandText = String.Format("SELECT [Index] as 'Index', [Address], [Zoom], [ScrollX], [ScrollY] FROM [tblFrame] [tf] INNER JOIN [tblGroup] [tg] ON [tg].[GroupID] = [tf].[GroupID] WHERE ([tg].[GroupName] = '{0}') ORDER BY [tf].[Index]", savedGroup.GroupName.Replace("'", "''"))

				rdr = cmd.ExecuteReader()
				pSavedTabList = SavedTab.ReadList(rdr)

			End If
			cmd.Connection.Close()

			Return savedGroup
		Catch ex As System.Exception
			pError = ex
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Returns the named group's tabs in Index order, as built by SavedTab.ReadList; returns
	''' Nothing on error.
	''' </summary>
	Public Function LoadTabs(ByVal pGroupName As String, Optional ByRef pError As System.Exception = Nothing) As ObservableCollection(Of SavedTab)
		Try

			Dim cmd As OleDbCommand = GetCommand(pError)
			Dim tabList As ObservableCollection(Of SavedTab) = New ObservableCollection(Of SavedTab)
			cmd.CommandText = String.Format("SELECT [Index] AS 'Index', [Address], [Zoom], [ScrollX], [ScrollY] FROM [tblFrame] [tf] INNER JOIN [tblGroup] [tg] ON [tg].[GroupID] = [tf].[GroupID] WHERE ([tg].[GroupName] = '{0}') ORDER BY [tf].[Index]", pGroupName.Replace("'", "''"))

			Dim rdr As OleDbDataReader = cmd.ExecuteReader()
			tabList = SavedTab.ReadList(rdr)
			cmd.Connection.Close()

			Return tabList
		Catch ex As System.Exception
			pError = ex
			Return Nothing
		End Try
	End Function

	Public Function LoadTabsForSponsoredGroup(ByVal pGroupName As String, Optional ByRef pError As System.Exception = Nothing) As ObservableCollection(Of SavedTab)
		Try
			Dim cmd As OleDbCommand = GetCommand(pError)
			Dim tabs As New ObservableCollection(Of SavedTab)
			cmd.CommandText = String.Format("SELECT [id] FROM [SponsoredGroups] WHERE ([Name] = '{0}')", Replace(pGroupName, "'", "''"))

			' With no matching name, CInt(Nothing) is 0 and the item query runs with group_id 0.
			Dim id As Integer = CInt(cmd.ExecuteScalar())
			cmd.CommandText = String.Format("SELECT [id], [Z], [A], [SX], [SY] FROM [SponsoredGroupsItems] WHERE ([group_id] = {0}) ORDER BY [id]", id)
			Dim rdr As OleDbDataReader = cmd.ExecuteReader()

			Dim tabId As Short
			Dim address As String = String.Empty
			Dim zoom As Decimal
			Dim scrollX As Short
			Dim scrollY As Short

			While rdr.Read()
				' Values that are NULL carry over from the previous item. An item id above 32767
				' makes the conversion to Short throw.
				If Not rdr.IsDBNull(0) Then
					tabId = CType(rdr.GetValue(0), Short)
				End If
				If Not rdr.IsDBNull(rdr.GetOrdinal("A")) Then
					address = rdr.GetString(rdr.GetOrdinal("A"))
				End If
				If Not rdr.IsDBNull(rdr.GetOrdinal("Z")) Then
					zoom = CType(rdr.GetValue(rdr.GetOrdinal("Z")), Decimal)
				End If
				If Not rdr.IsDBNull(rdr.GetOrdinal("SX")) Then
					scrollX = CType(rdr.GetValue(rdr.GetOrdinal("SX")), Short)
				End If
				If Not rdr.IsDBNull(rdr.GetOrdinal("SY")) Then
					scrollY = CType(rdr.GetValue(rdr.GetOrdinal("SY")), Short)
				End If

				tabs.Add(New SavedTab(tabId, address, zoom, scrollX, scrollY))
			End While
			cmd.Connection.Close()

			Return tabs
		Catch ex As System.Exception
			pError = ex
			Return Nothing
		End Try
	End Function
#End Region

#Region "Delete db records"
	''' <summary>
	''' Deletes one page and lowers its domain's Qty by one, whatever the page's own Qty was. For an
	''' unknown id, Convert.ToString(Nothing) gives an empty string, so the update targets rows
	''' whose Domain is empty. Returns the domain update's count.
	''' </summary>
	Public Function DeleteVisitedSite(ByVal pId As Long, Optional ByRef pError As System.Exception = Nothing) As Short
		Try
			Dim cmd As OleDbCommand = GetCommand(pError)
			cmd.CommandText = String.Format("SELECT [Domain] FROM [VisitedSites] WHERE [ID] = {0}", pId)
			Dim domain As String = Convert.ToString(cmd.ExecuteScalar())

			cmd.CommandText = String.Format("DELETE FROM [VisitedSites] WHERE [ID] = {0}", pId)
			Dim result As Long = cmd.ExecuteNonQuery()

			cmd.CommandText = String.Format("UPDATE [VisitedDomains] SET [Qty] = [Qty] - 1 WHERE ([Domain] = '{0}')", Replace(domain, "'", "''"))
			result = cmd.ExecuteNonQuery()
			cmd.Connection.Close()

			Return CShort(result)
		Catch ex As System.Exception
			pError = ex
			Return -1
		End Try
	End Function

	''' <summary>
	''' Deletes the group's frames by id, then the group by name. For an unknown name the id is 0,
	''' so frames with GroupID 0 are deleted. Returns the number of group rows deleted.
	''' </summary>
	Public Function DeleteConfig(ByVal pConfigName As String, Optional ByRef pError As System.Exception = Nothing) As Short
		Try
			Dim cmd As OleDbCommand = GetCommand(pError)
			cmd.CommandText = String.Format("SELECT [GroupID] FROM [tblGroup] WHERE ([GroupName] = '{0}')", pConfigName.Replace("'", "''"))
			Dim id As Long = CLng(cmd.ExecuteScalar())

			cmd.CommandText = String.Format("DELETE FROM [tblFrame] WHERE ([GroupID] = {0})", id)
			Dim result As Long = cmd.ExecuteNonQuery()

			cmd.CommandText = String.Format("DELETE FROM [tblGroup] WHERE ([GroupName] = '{0}')", pConfigName.Replace("'", "''"))
			result = cmd.ExecuteNonQuery()
			cmd.Connection.Close()


			Return CShort(result)
		Catch ex As System.Exception
			pError = ex
			Return -1
		End Try
	End Function
#End Region
	''' <summary>
	''' After a failed save: rolls back a transaction still pending on cmd and closes its connection.
	''' </summary>
	Private Shared Sub RollBackAndClose(ByVal cmd As OleDbCommand)
		If cmd IsNot Nothing Then
			' After a Commit or Rollback, Transaction.Connection is Nothing, so a transaction that
			' has already finished is not rolled back twice.
			If cmd.Transaction IsNot Nothing AndAlso cmd.Transaction.Connection IsNot Nothing Then cmd.Transaction.Rollback()
			cmd.Connection.Close()
		End If
	End Sub

	''' <summary>
	''' Opens a new connection on each call; the caller owns it and closes it through
	''' cmd.Connection.Close(). On failure it returns Nothing with pError set. A caller that then
	''' uses the command throws NullReferenceException, and its own catch replaces pError.
	''' </summary>
	Public Shared Function GetCommand(Optional ByRef pError As System.Exception = Nothing) As OleDbCommand
		Try
			Dim cnn As New OleDbConnection(m_con_string)
			Dim command As New OleDbCommand

			' Open Connection
			cnn.Open()

			command.Connection = cnn
			Return command
		Catch ex As System.Exception
			pError = ex
			Return Nothing
		End Try
	End Function
End Class
