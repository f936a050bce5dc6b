' Shared helpers for a browser app. Settings live in global variables and are copied to and from
' the Options table, which is read as one row: ReadSettingsFromDatabase fills the globals, builds
' TooltipFont and loads the blocked-word list when parental control is on, and
' SaveSettingsToDatabase writes them back. ChangeTooltipsSettings turns those globals and
' TooltipFont into WPF application resources, so it gives full results only after TooltipFont
' exists. ParentalControl_byURL chains IsDomainCorrect, CleanAddress and GetUrlSource and scans
' the page for the words filled by LoadListOfBlockedWords. CompactDatabases rebuilds the two
' Access files in place through one shared temp file.
Imports Microsoft.Win32
Imports EO.WebEngine

Imports System.IO
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text

Module modMain

    Public arrThemeNames() As String
    ''' <summary>
    ''' Stays Nothing until ReadSettingsFromDatabase builds it; SaveSettingsToDatabase and
    ''' ChangeTooltipsSettings skip all font work while it is Nothing.
    ''' </summary>
    Public TooltipFont As Drawing.Font

    Public AppStartPath As String = ""

    ''' <summary>
    ''' Empties dirName depth-first but leaves the folder itself in place. Each subfolder is emptied
    ''' by the recursive call before it is removed, and every delete error is swallowed, so a locked
    ''' file keeps its folder and all parent folders. An error while listing dirName itself is not
    ''' caught.
    ''' </summary>
    Public Sub DeleteDirectoryFiles(ByVal dirName As String)
        Dim enumDirectories = System.IO.Directory.EnumerateDirectories(dirName)

        For Each dir As String In enumDirectories
            DeleteDirectoryFiles(dir)
            Try
                ' A non-recursive delete, which succeeds only because the recursive call above has
                ' already emptied the folder.
                System.IO.Directory.Delete(dir)
            Catch ex As Exception
            End Try
        Next

        Dim enumFiles = System.IO.Directory.EnumerateFiles(dirName)

        For Each fileName In enumFiles
            Try
                System.IO.File.Delete(fileName)
            Catch ex As Exception
            End Try
        Next

    End Sub

    ''' <summary>
    ''' No return type is declared, so the Boolean comparison is returned as Object. It compares the
    ''' window's native handle with the handle that Win32.GetForegroundWindow returns.
    ''' </summary>
    Public Function IsWindowAtForeground(ByVal wnd As System.Windows.Window)
        Dim handle1 As IntPtr = New System.Windows.Interop.WindowInteropHelper(wnd).Handle

        Dim handle2 As IntPtr = Win32.GetForegroundWindow()
        Return handle1 = handle2

    End Function

#Region "Loading and saving the settings from and in the database"
    '---------------------------------------------------------------
    ' Subroutine: SaveSettingsToDatabase
    '
    ' Description: Saves the application options in the database
    '---------------------------------------------------------------
    Friend Sub SaveSettingsToDatabase()
        Dim oCmd As System.Data.OleDb.OleDbCommand
        Dim oErr As Exception = Nothing

        ' The same command is reused for every statement below. No UPDATE has a WHERE clause, so
        ' each value goes to every row of Options.
        oCmd = DBHandler.GetCommand(oErr)

        ' A concatenated Boolean becomes the word True or False, which Jet SQL reads as a Boolean
        ' literal.
        oCmd.CommandText = "UPDATE Options SET g_bo_DeleteCookies_At_The_End = " & g_bo_DeleteCookies_At_The_End
        oCmd.ExecuteNonQuery()
        oCmd.CommandText = "UPDATE Options SET g_bo_DeleteHistory_At_The_End = " & g_bo_DeleteHistory_At_The_End
        oCmd.ExecuteNonQuery()
        oCmd.CommandText = "UPDATE Options SET g_bo_DeleteTempFiles_At_The_End = " & g_bo_DeleteTempFiles_At_The_End
        oCmd.ExecuteNonQuery()

        oCmd.CommandText = "UPDATE Options SET g_bo_DisplayCleaningSummaryAtTheEnd = " & g_bo_DisplayCleaningSummaryAtTheEnd
        oCmd.ExecuteNonQuery()
        oCmd.CommandText = "UPDATE Options SET g_bo_Enable_Ads_Suppressor_From_Beginning = " & g_bo_Enable_Ads_Suppressor_From_Beginning
        oCmd.ExecuteNonQuery()
        oCmd.CommandText = "UPDATE Options SET g_bo_Enable_DNT = " & g_bo_Enable_DNT
        oCmd.ExecuteNonQuery()
        oCmd.CommandText = "UPDATE Options SET g_bo_ParentalControlEnabled = " & g_bo_ParentalControlEnabled
        oCmd.ExecuteNonQuery()
        oCmd.CommandText = "UPDATE Options SET g_bo_Record_Visual_History_on_the_Parallel_Search_form = " & g_bo_Record_Visual_History_on_the_Parallel_Search_form
        oCmd.ExecuteNonQuery()
        oCmd.CommandText = "UPDATE Options Set g_dtm_Database_Last_Compression_Date = '" & g_dtm_Database_Last_Compression_Date & "'"
        oCmd.ExecuteNonQuery()
        oCmd.CommandText = "UPDATE Options SET g_lToolTipBackgroundColor = " & g_lToolTipBackgroundColor
        oCmd.ExecuteNonQuery()
        oCmd.CommandText = "UPDATE Options SET g_lToolTipFontColor = " & g_lToolTipFontColor
        oCmd.ExecuteNonQuery()
        oCmd.CommandText = "UPDATE Options SET g_lToolTipStyle = " & g_lToolTipStyle
        oCmd.ExecuteNonQuery()
        oCmd.CommandText = "UPDATE Options SET g_lToolTipVisibleTime = " & g_lToolTipVisibleTime
        oCmd.ExecuteNonQuery()
        oCmd.CommandText = "UPDATE Options SET g_lToolTipDelayTime = " & g_lToolTipDelayTime
        oCmd.ExecuteNonQuery()
        ' OleDb binds ? placeholders by position, so the "@Value" name is ignored. Clearing first
        ' matters because the command is reused, and a leftover parameter would be bound to this
        ' statement. Nothing is stored as an empty string, so no null is written.
        oCmd.CommandText = "UPDATE Options SET g_s_PCPassword = ?"
        oCmd.Parameters.Clear()
        oCmd.Parameters.AddWithValue("@Value", If(g_s_PCPassword, ""))
        oCmd.ExecuteNonQuery()
        oCmd.CommandText = "UPDATE Options SET g_s_TabsOverloadStrategy = ?"
        oCmd.Parameters.Clear()
        oCmd.Parameters.AddWithValue("@Value", If(g_s_TabsOverloadStrategy, ""))
        oCmd.ExecuteNonQuery()
        oCmd.CommandText = "UPDATE Options SET g_sNickName = ?"
        oCmd.Parameters.Clear()
        oCmd.Parameters.AddWithValue("@Value", If(g_sNickName, ""))
        oCmd.ExecuteNonQuery()
        oCmd.CommandText = "UPDATE Options SET sReservedField2 = ?"
        oCmd.Parameters.Clear()
        oCmd.Parameters.AddWithValue("@Value", If(EO.Wpf.ThemeManager.AppTheme, ""))
        oCmd.ExecuteNonQuery()
        ' Cleared before going back to concatenated statements, so the next statement, which has
        ' no placeholder, carries no stale parameter.
        oCmd.Parameters.Clear()
        oCmd.CommandText = "UPDATE Options SET boDisplayTextDescriptionsUnderButtons = " & g_boDisplayTextDescriptionsUnderButtons
        oCmd.ExecuteNonQuery()

        ' When no font exists, the stored font columns keep whatever values they already hold.
        If Not TooltipFont Is Nothing Then
            oCmd.CommandText = "UPDATE Options SET g_boToolTip_FontBold = " & TooltipFont.Bold
            oCmd.ExecuteNonQuery()

            oCmd.CommandText = "UPDATE Options SET g_boToolTip_FontItalic = " & TooltipFont.Italic
            oCmd.ExecuteNonQuery()

            oCmd.CommandText = "UPDATE Options SET g_boToolTip_FontName = ?"
            oCmd.Parameters.Clear()
            oCmd.Parameters.AddWithValue("@Value", If(TooltipFont.FontFamily.Name, ""))
            oCmd.ExecuteNonQuery()
            oCmd.Parameters.Clear()

            ' Invariant culture writes a size such as 10.5 with a dot; a comma separator from the
            ' local culture would be read as SQL syntax.
            oCmd.CommandText = "UPDATE Options SET g_boToolTip_FontSize = " & TooltipFont.Size.ToString(System.Globalization.CultureInfo.InvariantCulture)
            oCmd.ExecuteNonQuery()

            oCmd.CommandText = "UPDATE Options SET g_boToolTip_FontStrikethrough = " & TooltipFont.Strikeout
            oCmd.ExecuteNonQuery()

            oCmd.CommandText = "UPDATE Options SET g_boToolTip_FontUnderline = " & TooltipFont.Underline
            oCmd.ExecuteNonQuery()
        End If

    End Sub


    ''' <summary>
    ''' Writes the bookmarks-bar flag to boReservedField1. ReadSettingsFromDatabase reads that
    ''' column back into g_bo_BookmarksBarVisible, defaulting to False when it is null.
    ''' </summary>
    Public Sub SaveBookmarksBarVisibilityToDatabase()
        Dim oCmd As System.Data.OleDb.OleDbCommand
        Dim oErr As Exception = Nothing

        oCmd = DBHandler.GetCommand(oErr)

        oCmd.CommandText = "UPDATE Options SET boReservedField1 = " & g_bo_BookmarksBarVisible.ToString
        oCmd.ExecuteNonQuery()
    End Sub

    '---------------------------------------------------------------
    ' Subroutine: ReplaceParentalPassword
    '
    ' Description: Replaces the old app password with a new one
    '   
    '---------------------------------------------------------------
    Friend Sub ReplaceParentalPassword(ByVal strNewParentalPassword As String)
        ' Opens its own connection from g_con_string instead of going through DBHandler. Like the
        ' other updates, it sets the password on every row, and Nothing is stored as an empty
        ' string.
        Dim oConn As System.Data.OleDb.OleDbConnection
        Dim oCmd As System.Data.OleDb.OleDbCommand
        Dim SQL As String

        oConn = New System.Data.OleDb.OleDbConnection(g_con_string)
        oConn.Open()
        SQL = "UPDATE Options SET g_s_PCPassword = ?"
        oCmd = New System.Data.OleDb.OleDbCommand(SQL, oConn)
        oCmd.Parameters.AddWithValue("@Password", If(strNewParentalPassword, ""))

        oCmd.ExecuteNonQuery()
        oConn.Close()
    End Sub

#End Region

#Region "Blocking Ads, Sites with adult content"
    '---------------------------------------------------------------
    ' Function: ParentalControl_byURL
    '
    ' Description: Checks if there are forbidden words at the page
    ' specified by URL. If there are any, it replaces the navigation to an offending page
    ' with navigation to a blank page
    '---------------------------------------------------------------
    Friend Function ParentalControl_byURL(ByVal URL As String) As Boolean
        ' Any runtime error jumps to L0 and returns False, so on an error the page is allowed
        ' rather than blocked.
        On Error GoTo L0
        Dim r As Boolean = False
        Dim lCount As Integer
        Dim intI As Integer
        Dim stData As String
        Dim oErr As Exception = Nothing

        ' With parental control off, the function returns False without any network access.
        If g_bo_ParentalControlEnabled Then

            ' An address that IsDomainCorrect rejects is never fetched and is not blocked.
            If Not IsDomainCorrect(URL) Then Return r

            If Not Left(URL, 4) = "http" And Not Left(URL, 4) = "www." Then URL = "www." & URL
            If Not Left(URL, 4) = "http" Then URL = "http://" & URL

            ' Downloads the whole page synchronously. On failure GetUrlSource returns an empty
            ' string, so the scan below is skipped and False is returned.
            stData = GetUrlSource(URL, oErr)

            ' Scans only when the word array has an index 0 and the page text is not blank;
            ' comparing with "" using > is true for any non-empty string.
            If IsInNumericalArray(g_s_BlockedWords, 0) And Trim(stData) > "" Then
                lCount = UBound(g_s_BlockedWords)
                For intI = 0 To lCount
                    If IsInNumericalArray(g_s_BlockedWords, intI) Then
                        ' Blank entries are skipped because InStr with an empty search string
                        ' returns the start position, which would block every page. The match is a
                        ' case-insensitive substring test, so the word "cat" also blocks a page
                        ' that contains "Category".
                        If Trim(g_s_BlockedWords(intI)) > "" And InStr(1, stData, g_s_BlockedWords(intI), CompareMethod.Text) <> 0 Then 'case insensitive, 1 - start position of search, 0 - case sensitve
                            Return True ' contains a forbidden word , block it 

                        End If

                    End If

                Next
            End If

        End If

        Return False
' Error target of the On Error statement above.
L0:
        Return False
    End Function

    ''' <summary>
    ''' Whether a URL is an ad is decided by Database.IsUrlAd; each positive answer adds one to
    ''' g_l_Ads_Blocked.
    ''' </summary>
    Friend Function SuppressAd(ByVal URL As String) As Boolean

        Dim r As Boolean = Database.IsUrlAd(URL)
        If r Then
            g_l_Ads_Blocked += 1
        End If
        Return r
    End Function
#End Region

#Region "Red Menu - Options"
    ''' <summary>
    ''' Loads the application options from the database
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub ReadSettingsFromDatabase()
        ' Only the first row is read. When the table is empty, the globals keep their current
        ' values, but TooltipFont is still rebuilt from the g_boToolTip_* globals.
        Dim strSQL As String
        Dim oDB As New clsDB()
        Dim oDT As DataTable

        strSQL = "SELECT * FROM Options;"
        oDT = oDB.SelectByQuery(strSQL)

        If oDT.Rows.Count > 0 Then
            ' These first seven columns have no null check, so they must hold values; a DBNull
            ' cannot be converted to Boolean and throws.
            g_bo_DeleteCookies_At_The_End = oDT.Rows(0).Item("g_bo_DeleteCookies_At_The_End")
            g_bo_DeleteHistory_At_The_End = oDT.Rows(0).Item("g_bo_DeleteHistory_At_The_End")
            g_bo_DeleteTempFiles_At_The_End = oDT.Rows(0).Item("g_bo_DeleteTempFiles_At_The_End")
            g_bo_DisplayCleaningSummaryAtTheEnd = oDT.Rows(0).Item("g_bo_DisplayCleaningSummaryAtTheEnd")
            g_bo_Enable_Ads_Suppressor_From_Beginning = oDT.Rows(0).Item("g_bo_Enable_Ads_Suppressor_From_Beginning")
            g_bo_Enable_DNT = oDT.Rows(0).Item("g_bo_Enable_DNT")
            g_bo_ParentalControlEnabled = oDT.Rows(0).Item("g_bo_ParentalControlEnabled")
            g_bo_Record_Visual_History_on_the_Parallel_Search_form = IIf(oDT.Rows(0).IsNull("g_bo_Record_Visual_History_on_the_Parallel_Search_form"), False, oDT.Rows(0).Item("g_bo_Record_Visual_History_on_the_Parallel_Search_form"))
            g_s_ReferencesName = IIf(oDT.Rows(0).IsNull("g_bo_ReferencesQueryString"), "Google", oDT.Rows(0).Item("g_bo_ReferencesQueryString")) 'Currently the only choice is Google.com, I may add additional search engines in the future

            ' A null date falls back to a fixed early default date, so any age check against it
            ' treats the action as long overdue.
            g_dtm_Database_Last_Compression_Date = IIf(oDT.Rows(0).IsNull("g_dtm_Database_Last_Compression_Date"), #1/1/2001#, oDT.Rows(0).Item("g_dtm_Database_Last_Compression_Date"))
            g_dtm_Date_Last_Load_Of_Ads_For_Favorites = IIf(oDT.Rows(0).IsNull("g_dtm_Date_Last_Load_Of_Ads_For_Favorites"), #1/1/2001#, oDT.Rows(0).Item("g_dtm_Date_Last_Load_Of_Ads_For_Favorites"))
            g_dtm_Date_Last_Load_Of_Ads_For_AddSite = IIf(oDT.Rows(0).IsNull("g_dtm_Date_Last_Load_Of_Ads_For_AddSite"), #1/1/2001#, oDT.Rows(0).Item("g_dtm_Date_Last_Load_Of_Ads_For_AddSite"))
            g_dtm_Date_Last_Load_Of_Sponsored_Groups = IIf(oDT.Rows(0).IsNull("g_dtm_Date_Last_Load_Of_Sponsored_Groups"), #1/1/2001#, oDT.Rows(0).Item("g_dtm_Date_Last_Load_Of_Sponsored_Groups"))

            g_lToolTipBackgroundColor = IIf(oDT.Rows(0).IsNull("g_lToolTipBackgroundColor"), 0, oDT.Rows(0).Item("g_lToolTipBackgroundColor"))
            ' If is used here instead of IIf because IIf evaluates both branches, and Int32.Parse
            ' on a DBNull value would throw even when the column is null. The IIf lines are safe
            ' to evaluate both ways only because Item returns DBNull harmlessly.
            g_lToolTipFontColor = If(oDT.Rows(0).IsNull("g_lToolTipFontColor"), 0, Int32.Parse(oDT.Rows(0).Item("g_lToolTipFontColor")))
            g_lToolTipStyle = IIf(oDT.Rows(0).IsNull("g_lToolTipStyle"), 0, oDT.Rows(0).Item("g_lToolTipStyle"))
            g_lToolTipVisibleTime = If(oDT.Rows(0).IsNull("g_lToolTipVisibleTime"), 0, Int32.Parse(oDT.Rows(0).Item("g_lToolTipVisibleTime")))
            g_lToolTipDelayTime = If(oDT.Rows(0).IsNull("g_lToolTipDelayTime"), 0, Int32.Parse(oDT.Rows(0).Item("g_lToolTipDelayTime")))
            g_s_PCPassword = IIf(oDT.Rows(0).IsNull("g_s_PCPassword"), "", oDT.Rows(0).Item("g_s_PCPassword"))
            ' Defaults when null: "Shrink" for tab overflow, "Classic" for the theme, "Courier" at
            ' 12 for the tooltip font, and True for text under buttons.
            g_s_TabsOverloadStrategy = IIf(oDT.Rows(0).IsNull("g_s_TabsOverloadStrategy"), "Shrink", oDT.Rows(0).Item("g_s_TabsOverloadStrategy"))
            g_sNickName = IIf(oDT.Rows(0).IsNull("g_sNickName"), "", oDT.Rows(0).Item("g_sNickName"))

            EO.Wpf.ThemeManager.AppTheme = IIf(oDT.Rows(0).IsNull("sReservedField2"), "Classic", oDT.Rows(0).Item("sReservedField2"))
            g_boDisplayTextDescriptionsUnderButtons = If(oDT.Rows(0).IsNull("boDisplayTextDescriptionsUnderButtons"), True, Boolean.Parse(oDT.Rows(0).Item("boDisplayTextDescriptionsUnderButtons")))

            g_boToolTip_FontBold = If(oDT.Rows(0).IsNull("g_boToolTip_FontBold"), False, Boolean.Parse(oDT.Rows(0).Item("g_boToolTip_FontBold")))
            g_boToolTip_FontItalic = If(oDT.Rows(0).IsNull("g_boToolTip_FontItalic"), False, Boolean.Parse(oDT.Rows(0).Item("g_boToolTip_FontItalic")))
            g_boToolTip_FontName = IIf(oDT.Rows(0).IsNull("g_boToolTip_FontName"), "Courier", oDT.Rows(0).Item("g_boToolTip_FontName"))

            If oDT.Rows(0).IsNull("g_boToolTip_FontSize") Then
                g_boToolTip_FontSize = 12
            Else
                ' CDbl accepts either a numeric column or text such as "10.5", as written by
                ' SaveSettingsToDatabase.
                g_boToolTip_FontSize = CDbl(oDT.Rows(0).Item("g_boToolTip_FontSize"))
            End If


            g_boToolTip_FontStrikethrough = If(oDT.Rows(0).IsNull("g_boToolTip_FontStrikethrough"), False, Boolean.Parse(oDT.Rows(0).Item("g_boToolTip_FontStrikethrough")))
            g_boToolTip_FontUnderline = If(oDT.Rows(0).IsNull("g_boToolTip_FontUnderline"), False, Boolean.Parse(oDT.Rows(0).Item("g_boToolTip_FontUnderline")))

            If oDT.Rows(0).IsNull("boReservedField1") Then
                g_bo_BookmarksBarVisible = False
            Else
                g_bo_BookmarksBarVisible = Boolean.Parse(oDT.Rows(0).Item("boReservedField1"))
            End If

        End If

        ' Each flag contributes its FontStyle bit via Or. For example, bold plus underline gives
        ' Bold (1) Or Underline (4) = 5, and no flags gives 0, which is Regular. The font is built
        ' even when no Options row was read.
        TooltipFont = New System.Drawing.Font(g_boToolTip_FontName, g_boToolTip_FontSize, CType(IIf(g_boToolTip_FontBold, Drawing.FontStyle.Bold, 0) Or
                                               IIf(g_boToolTip_FontItalic, Drawing.FontStyle.Italic, 0) Or
                                               IIf(g_boToolTip_FontStrikethrough, Drawing.FontStyle.Strikeout, 0) Or
                                               IIf(g_boToolTip_FontUnderline, Drawing.FontStyle.Underline, 0), Drawing.FontStyle))

        ' The word list is loaded only when parental control is on at startup. If the array was
        ' never filled, ParentalControl_byURL finds no index 0 and blocks nothing.
        If g_bo_ParentalControlEnabled Then
            LoadListOfBlockedWords()
        End If
    End Sub

    ''' <summary>
    ''' Saves the application options in the database
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub SaveSettingsFromDatabase()
        ' Despite its name, writes only the parental-control flag, to every row of Options,
        ' through its own connection.
        Dim strSQL As String
        Dim oConn As System.Data.OleDb.OleDbConnection
        Dim oCmd As System.Data.OleDb.OleDbCommand

        oConn = New System.Data.OleDb.OleDbConnection(g_con_string)
        oConn.Open()
        strSQL = "UPDATE Options SET g_bo_ParentalControlEnabled = " & g_bo_ParentalControlEnabled.ToString
        oCmd = New System.Data.OleDb.OleDbCommand(strSQL, oConn)
        oCmd.ExecuteNonQuery()
        oConn.Close()
    End Sub

    Friend Sub LoadListOfBlockedWords()
        Dim oConn As System.Data.OleDb.OleDbConnection
        Dim oCmd As System.Data.OleDb.OleDbCommand
        Dim oRS As System.Data.OleDb.OleDbDataReader
        Dim strSQL As String
        Dim intI As Integer

        oConn = New System.Data.OleDb.OleDbConnection(g_con_string)
        oConn.Open()
        Try
            strSQL = "SELECT Word FROM [ForbiddenWords] ORDER BY [Word]"
            oCmd = New System.Data.OleDb.OleDbCommand(strSQL, oConn)

            oRS = oCmd.ExecuteReader
            ' For a SELECT, RecordsAffected is -1, so this creates an empty array, and the loop
            ' grows it one slot per row. For example, three words give upper bounds 0, 1 and 2.
            ' With no rows, the array stays empty, and ParentalControl_byURL then skips its scan.
            ReDim g_s_BlockedWords(oRS.RecordsAffected)
            intI = 0
            While oRS.Read()
                If intI > UBound(g_s_BlockedWords) Then ReDim Preserve g_s_BlockedWords(intI)
                g_s_BlockedWords(intI) = oRS(0)
                intI += 1
            End While

            ' The reader and command are closed only when reading succeeds; the Finally block
            ' closes the connection in every case.
            oRS.Close()
            oCmd.Dispose()
        Finally
            oConn.Close()
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Checks run in order and the first match decides. An empty address passes. An address made
    ''' only of digits, dots and colons that has a dot passes, which covers an IPv4 address with a
    ''' port. Then come length, space and dot checks, a few common endings and schemes, and finally
    ''' a lookup in the DomainExtension table.
    ''' </summary>
    Public Function IsDomainCorrect(ByVal sAddress As String) As Boolean
        On Error GoTo L0
        Dim iPos As Integer
        Dim sDomainExtension As String

        sAddress = CleanAddress(sAddress)

        If sAddress = "" Then Return True
        If AllDigits(Replace(Replace(sAddress, ":", ""), ".", "")) And InStr(sAddress, ".") > 0 Then Return True

        iPos = InStr(sAddress, ".")

        ' iPos is the 1-based position of the first dot, or 0 if there is none. For "ab.c", 4 - 3
        ' = 1, which is less than 2, so it is rejected; with no dot the test becomes a length
        ' below 2.
        If Len(sAddress) - iPos < 2 Then Return False 'NOT OK - url is too short


        If InStr(sAddress, " ") > 0 Or iPos = 0 Or Len(sAddress) <= 3 Then Return False

        ' The ending is matched anywhere in the address, not only at the end, so "docs.cat" passes
        ' because it contains ".ca".
        If InStr(sAddress, ".com") > 0 Or InStr(sAddress, ".org") > 0 Or InStr(sAddress, ".net") > 0 Or InStr(sAddress, ".ca") > 0 Then Return True

        If StrConv(Left(sAddress, 7), vbLowerCase) = "file://" Then Return True

        If StrConv(Left(sAddress, 4), vbLowerCase) = "ftp:" Or StrConv(Left(sAddress, 4), vbLowerCase) = "ftps" Then Return True
        'Check the database
        sDomainExtension = "SELECT DomainExtension from DomainExtension where '" & sAddress & "' like '*'+DomainExtension+'*'"
        Debug.Print(sDomainExtension)
        Dim oConn As System.Data.OleDb.OleDbConnection
        oConn = New System.Data.OleDb.OleDbConnection(g_con_string)
        oConn.Open()

        Dim oCmd As System.Data.OleDb.OleDbCommand
        Dim oRS As System.Data.OleDb.OleDbDataReader

        oCmd = New System.Data.OleDb.OleDbCommand(sDomainExtension, oConn)

        oRS = oCmd.ExecuteReader

        ' Any single matching extension is enough for the address to pass.
        Dim rowExists As Boolean = oRS.HasRows

        oRS.Close()
        oCmd.Dispose()
        oConn.Close()

        If rowExists Then
            Return True
        Else
            Return False
        End If

' After an error, a message box is shown and control falls off the end, so the function returns
' its default, False. oRS and oConn may still be Nothing here, which the checks allow for.
L0:
        If oRS IsNot Nothing Then oRS.Close()
        If oConn IsNot Nothing Then oConn.Close()
        MsgBox("Error in IsDomainCorrect function: " & Err.Description, MsgBoxStyle.Critical, "Problem")
    End Function

    Public Function CleanAddress(ByVal sAddress As String) As String
        If sAddress = "" Then Return ""

        sAddress = Trim(sAddress)
        sAddress = Replace(sAddress, "http://", "")
        sAddress = Replace(sAddress, "https://", "")
        sAddress = Replace(sAddress, "www.", "")
        sAddress = Replace(sAddress, "ftp://", "")
        If Right(sAddress, 1) = "/" And Len(sAddress) > 1 Then sAddress = Left(sAddress, Len(sAddress) - 1)
        sAddress = Replace(sAddress, "'", "''")

        Return sAddress
    End Function

    ''' <summary>
    ''' Compares each character as a string against "0" and "9". An empty string returns True, which
    ''' is why IsDomainCorrect also requires a dot.
    ''' </summary>
    Public Function AllDigits(ByVal txt As String) As Boolean
        Dim ch As String

        AllDigits = True

        For i = 1 To Len(txt)
            ch = Mid$(txt, i, 1)
            If ch < "0" Or ch > "9" Then
                AllDigits = False
                Exit For
            End If
        Next i
    End Function

    ''' <summary>
    ''' Returns True only when the download finishes; any exception is swallowed and gives False.
    ''' </summary>
    Public Function DownloadFile(ByVal url As String, ByVal outputFileName As String) As Boolean
        Dim r As Boolean = False

        Try
            'Creates a new WebClient instance.
            Dim myWebClient As New WebClient()

            'Downloads the resource with a specified URI to a local file.
            myWebClient.DownloadFile(url, outputFileName)
            r = True

        Catch e As Exception
        End Try

        Return r
    End Function

    ''' <summary>
    ''' On success pError is left untouched, so a caller must not treat a non-Nothing pError as
    ''' belonging to this call. On failure it gets the exception and the result is an empty string.
    ''' </summary>
    Public Function GetUrlSource(ByVal sUrl As String, ByRef pError As Exception) As String
        Try
            Dim data As String
            Dim objWebClient As New WebClient()
            data = objWebClient.DownloadString(sUrl)

            GetUrlSource = data
        Catch eErr As Exception
            pError = eErr
            Return String.Empty
        End Try
    End Function


    ''' <summary>
    ''' Whether intArg is an index of arr; an array that was never filled has none.
    ''' </summary>
    Private Function IsInNumericalArray(arr() As String, intArg As Integer) As Boolean
        Return arr IsNot Nothing AndAlso intArg >= 0 AndAlso intArg <= UBound(arr)
    End Function

    ''' <summary>
    ''' Digits are kept as they are; every other character is shifted by num plus its 1-based
    ''' position, upward when that stays below 128 and downward otherwise. With num 1, "ab" gives
    ''' 97+2 = 99 and 98+3 = 101, so "ce", upper-cased to "CE".
    ''' </summary>
    Private Function g_EncryptString(ByVal sString As String, Optional num As Integer = 1) As String
        Dim x As Integer
        Dim retString As String
        Dim nASCII As Integer
        Dim [cChar] As String
        retString = ""
        For x = 1 To Len(sString)
            [cChar] = Mid$(sString, x, 1)
            If IsNumeric([cChar]) Then
                retString = retString & [cChar]
            Else
                nASCII = Asc([cChar])
                If (nASCII < 128 - num - x) Then
                    retString = retString & Chr(nASCII + num + x)
                Else
                    retString = retString & Chr(nASCII - num - x)
                End If
            End If
        Next
        Return UCase(retString)
    End Function
    ''' <summary>
    ''' The Mid statement overwrites characters in place, so the length never changes. Each of &lt;
    ''' &gt; : / \ | ? * becomes an underscore and a double quote becomes a single quote;
    ''' "File1.asp?Id=4" becomes "File1.asp_Id=4".
    ''' </summary>
    Public Function MakeAValidFileName(ByVal strFileName As String) As String
        Dim iNrCh As Integer, x As Integer
        iNrCh = Len(strFileName)
        'OK too look for somethiong like File1.asp?Id=4
        For x = 1 To iNrCh

            If Mid(strFileName, x, 1) Like "[<>:/\|?*]" Then
                Mid(strFileName, x, 1) = "_"
            End If

            ' A Like pattern made of a double quote alone has no wildcard, so this is an exact
            ' match on that character.
            If Mid(strFileName, x, 1) Like Chr(34) Then
                Mid(strFileName, x, 1) = Chr(39)
            End If

        Next

        Return strFileName
    End Function

    ''' <summary>
    ''' The order is fixed: clear the temp file, compact the main database into it, swap it in,
    ''' reset the quotes flags, update the new main database, then compact quotes through the same
    ''' temp path. g_con_string and g_con_quotes_string must point at galnenex.mdb and quotes.mdb in
    ''' g_s_Folder_Databases, because those are the files deleted and replaced.
    ''' </summary>
    Friend Function CompactDatabases(ByRef ex As Exception) As Boolean
        Dim strSQL As String
        Dim res As Boolean = True

        Try
            Dim sDestinationConnectionString As String

            Dim sTempDB As String
            Dim sGALNENEX As String

            Dim sQuotesDB As String
            'We are passing database pasword only in SourceConnectionString, so will also pass it into DestinationConnectionString to make it work during compacting
            sTempDB = g_s_Folder_Databases & "\temp.mdb"
            sGALNENEX = g_s_Folder_Databases & "\galnenex.mdb"

            sQuotesDB = g_s_Folder_Databases & "\quotes.mdb"

            'Delete the temp database if it exists
            If IO.File.Exists(sTempDB) Then IO.File.Delete(sTempDB)

            Dim jro As New JRO.JetEngine()

            'Examine galnenex.mdb
            sDestinationConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sTempDB & ";Jet OLEDB:Database Password=" & g_s_DBPassword & ";"

            'Compact each file
            jro.CompactDatabase(g_con_string, sDestinationConnectionString)

            'Check if we really have compacted galnenex.mdb
            If Not IO.File.Exists(sTempDB) Then Throw New Exception("Error on compacting GALNENEX.mdb")

            ' File.Move fails when the target exists, so the old file is deleted first; the delete
            ' also fails if the file is still open elsewhere.
            IO.File.Delete(sGALNENEX)

            IO.File.Move(sTempDB, sGALNENEX)

            'Clean the temp database 
            If System.IO.File.Exists(sTempDB) Then System.IO.File.Delete(sTempDB)

            'Setting all quotes to InUse = FALSE
            strSQL = "UPDATE Quote SET ExcludeForCurrentSession = False;"
            Dim oConn As New System.Data.OleDb.OleDbConnection(g_con_quotes_string)
            oConn.Open()
            Dim oCmd As New System.Data.OleDb.OleDbCommand(strSQL, oConn)
            oCmd.ExecuteNonQuery()
            oConn.Close()

            'Clear the table [ClosedWindows] during compacting the database
            strSQL = "DELETE FROM [ClosedWindows]"
            ' These writes go to the freshly compacted galnenex.mdb, which now sits at the original
            ' path.
            oConn = New System.Data.OleDb.OleDbConnection(g_con_string)
            oConn.Open()
            oCmd = New System.Data.OleDb.OleDbCommand(strSQL, oConn)
            oCmd.ExecuteNonQuery()
            'Update the field that holds the last datetime when the databases was compacted
            strSQL = "UPDATE [Options] SET [g_dtm_Database_Last_Compression_Date] = Now()"
            oCmd = New System.Data.OleDb.OleDbCommand(strSQL, oConn)
            oCmd.ExecuteNonQuery()
            oConn.Close()

            'Compact each file
            jro.CompactDatabase(g_con_quotes_string, sDestinationConnectionString)

            'Check if we really have compacted quotes.mdb
            If Not IO.File.Exists(sTempDB) Then Throw New Exception("Error on compacting quotes.mdb")

            IO.File.Delete(sQuotesDB)

            IO.File.Move(sTempDB, sQuotesDB)

            'Clean the temp database 
            If System.IO.File.Exists(sTempDB) Then System.IO.File.Delete(sTempDB)
        Catch eErr As Exception
            ' Any failure returns False and hands the exception back through ex. Files replaced
            ' before the failure stay replaced.
            res = False
            ex = eErr
        End Try

        CompactDatabases = res

    End Function

    ''' <summary>
    ''' Threads made this way are foreground by default, so the process keeps running until
    ''' compaction ends. The result and any exception are discarded.
    ''' </summary>
    Public Sub CompactDatabasesAtBackground()
        Dim oParamThread As New Threading.ThreadStart(AddressOf CompactDatabasesThread)
        Dim th1 As New Threading.Thread(oParamThread)
        th1.Priority = Threading.ThreadPriority.Highest
        th1.Start()

    End Sub

    Private Sub CompactDatabasesThread()
        'This thread will not be visible by user and will compact a database in the backgropund
        Dim ex As New Exception
        ' ex is passed ByRef but is never read afterward.
        CompactDatabases(ex)
    End Sub

    ''' <summary>
    ''' Each resource is removed before being added because ResourceDictionary.Add throws on a
    ''' duplicate key.
    ''' </summary>
    Sub ChangeTooltipsSettings()
        ' Remove the old resource with this Key.
        System.Windows.Application.Current.Resources.Remove("ToolTipFontColor")

        ' Add a new resource with this Key.
        Dim objColor As System.Drawing.Color = Drawing.Color.FromArgb(g_lToolTipFontColor)
        System.Windows.Application.Current.Resources.Add("ToolTipFontColor", New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(objColor.R, objColor.G, objColor.B)))

        ' Remove the old resource with this Key.
        System.Windows.Application.Current.Resources.Remove("ToolTipBackgroundColor")

        ' Add a new resource with this Key.
        objColor = Drawing.Color.FromArgb(g_lToolTipBackgroundColor)
        System.Windows.Application.Current.Resources.Add("ToolTipBackgroundColor", New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(objColor.R, objColor.G, objColor.B)))

        ' Only the two named styles change the corner radius; any other value leaves the existing
        ' TooltipCornerRadius resource as it is.
        If g_lToolTipStyle = enmToolTipStyle.ecsSquare Then
            ' Remove the old resource with this Key.
            System.Windows.Application.Current.Resources.Remove("TooltipCornerRadius")

            ' Add a new resource with this Key.
            System.Windows.Application.Current.Resources.Add("TooltipCornerRadius", New System.Windows.CornerRadius(0))
        ElseIf g_lToolTipStyle = enmToolTipStyle.ecsRounded Then
            ' Remove the old resource with this Key.
            System.Windows.Application.Current.Resources.Remove("TooltipCornerRadius")

            ' Add a new resource with this Key.
            System.Windows.Application.Current.Resources.Add("TooltipCornerRadius", New System.Windows.CornerRadius(7))
        End If

        If Not TooltipFont Is Nothing Then
            ' Remove the old resource with this Key.
            System.Windows.Application.Current.Resources.Remove("ToolTipFontFamily")

            ' Add a new resource with this Key.
            System.Windows.Application.Current.Resources.Add("ToolTipFontFamily", New System.Windows.Media.FontFamily(TooltipFont.FontFamily.Name))

            ' Remove the old resource with this Key.
            System.Windows.Application.Current.Resources.Remove("ToolTipFontSize")

            ' Add a new resource with this Key.
            System.Windows.Application.Current.Resources.Add("ToolTipFontSize", CDbl(TooltipFont.Size))

            ' Style is a bit set, so a single flag is tested by masking; for example, Bold Or
            ' Italic (3) And Italic (2) is nonzero.
            If (TooltipFont.Style And System.Drawing.FontStyle.Italic) <> 0 Then
                ' Remove the old resource with this Key.
                System.Windows.Application.Current.Resources.Remove("ToolTipFontStyle")

                ' Add a new resource with this Key.
                System.Windows.Application.Current.Resources.Add("ToolTipFontStyle", System.Windows.FontStyles.Italic)
            Else
                ' Remove the old resource with this Key.
                System.Windows.Application.Current.Resources.Remove("ToolTipFontStyle")

                ' Add a new resource with this Key.
                System.Windows.Application.Current.Resources.Add("ToolTipFontStyle", System.Windows.FontStyles.Normal)
            End If


            If (TooltipFont.Style And System.Drawing.FontStyle.Bold) <> 0 Then

                ' Remove the old resource with this Key.
                System.Windows.Application.Current.Resources.Remove("ToolTipFontWeight")

                ' Add a new resource with this Key.
                System.Windows.Application.Current.Resources.Add("ToolTipFontWeight", System.Windows.FontWeights.Bold)
            Else
                ' Remove the old resource with this Key.
                System.Windows.Application.Current.Resources.Remove("ToolTipFontWeight")

                ' Add a new resource with this Key.
                System.Windows.Application.Current.Resources.Add("ToolTipFontWeight", System.Windows.FontWeights.Normal)
            End If

        End If


        ' Only warns when galnenex.mdb is missing; the tooltip changes above have already been
        ' applied.
        If Not IO.File.Exists(g_s_Folder_Databases & "\galnenex.mdb") Then
            System.Windows.Forms.MessageBox.Show(g_s_Folder_Databases & "\galnenex.mdb file not exists!", "Error!", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
        End If

    End Sub

    ''' <summary>
    ''' The hash input is the current tick count followed by strArg, so two calls in the same tick
    ''' with the same argument return the same name. ASCII encoding turns non-ASCII characters into
    ''' "?". The MD5 result is 16 bytes, which gives 32 lowercase hex characters.
    ''' </summary>
    Function GetTempName(ByVal strArg As String) As String
        Dim hasher As New MD5CryptoServiceProvider()
        Dim dataToHash As [Byte]()
        Dim hashvalue As [Byte]()
        Dim stringBuilder As New StringBuilder()

        dataToHash = ASCIIEncoding.ASCII.GetBytes(Now.Ticks & strArg)
        hashvalue = hasher.ComputeHash(dataToHash)

        For Each b As Byte In hashvalue
            stringBuilder.Append(b.ToString("x2"))
        Next

        Return stringBuilder.ToString()

    End Function


    ''' <summary>
    ''' Play returns at once while the sound plays asynchronously; a missing file is silently
    ''' ignored.
    ''' </summary>
    Public Sub PlaySound(wavFile As String)
        If IO.File.Exists(wavFile) Then
            Dim soundPlayer As New System.Media.SoundPlayer(wavFile)

            soundPlayer.Play()
        End If
    End Sub

    ''' <summary>
    ''' Four Integers in left, top, right, bottom order, the same layout as the Win32 RECT
    ''' structure.
    ''' </summary>
    Public Structure RectAPI
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

    ''' <summary>
    ''' Field names and order follow the Win32 WINDOWINFO structure, with cbSize first as its size
    ''' field.
    ''' </summary>
    Public Structure WINDOWINFO
        Public cbSize As Integer
        Public rcWindow As System.Windows.Rect
        Public rcClient As System.Windows.Rect
        Public dwStyle As Integer
        Public dwExStyle As Integer
        Public dwWindowStatus As UInt32
        Public cxWindowBorders As UInt32
        Public cyWindowBorders As UInt32
        Public atomWindowType As UInt16
        Public wCreatorVersion As Int16
    End Structure

End Module
