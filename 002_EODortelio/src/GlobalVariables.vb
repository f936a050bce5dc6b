''' <summary>
''' Holds the program's shared state as module-level fields: settings, folder paths, database names
''' and connection strings, window positions, cleanup flags and web addresses. As Public members of
''' a Module, the fields can be reached by bare name from any code in the project. Each one holds a
''' single process-wide value with no locking around it. Fields with an initializer start with that
''' value. The rest start at their type default (an empty reference, False, zero or
''' DateTime.MinValue) until other code assigns them, so a reader must not assume a path or string
''' is set before startup code fills it.
''' </summary>
Public Module GlobalVariables
    Public g_s_Hosts_version As String = ""
    Public g_boDisplayTextDescriptionsUnderButtons As Boolean
    Public g_dtm_Database_Last_Compression_Date As DateTime
    ''' <summary>
    ''' Date and DateTime are the same type in Visual Basic, so these load dates and the compression
    ''' date above compare directly, and an unassigned one reads as DateTime.MinValue.
    ''' </summary>
    Public g_dtm_Date_Last_Load_Of_Ads_For_Favorites As Date
    Public g_dtm_Date_Last_Load_Of_Ads_For_AddSite As Date
    Public g_dtm_Date_Last_Load_Of_Sponsored_Groups As Date
    ''' <summary>
    ''' Despite the shared prefix, the first two tooltip font fields hold a String name and a Single
    ''' size, and only the last four are Boolean style switches.
    ''' </summary>
    Public g_boToolTip_FontName As String
    Public g_boToolTip_FontSize As Single
    Public g_boToolTip_FontBold As Boolean
    Public g_boToolTip_FontItalic As Boolean
    Public g_boToolTip_FontUnderline As Boolean
    Public g_boToolTip_FontStrikethrough As Boolean
    Public g_boSuppressAds As Boolean

    Public g_l_Ads_Blocked As Integer
    Public g_dtmAppStartTime As DateTime
    'tootips settings
#Region "CtustomToolTips.xaml.vb variables"
    Public g_lToolTipDelayTime As Integer
    Public g_lToolTipVisibleTime As Integer
    Public g_lToolTipBackgroundColor As Integer
    Public g_lToolTipFontColor As Integer
    Public g_lToolTipStyle As Integer
    Public g_lHelpFormTop As Long
    Public g_lHelpFormLeft As Long
    Public g_lHelpFormWidth As Long
    Public g_lHelpFormHeight As Long
#End Region

    Public g_bo_Enable_DNT As Boolean
    Public g_bo_Enable_Ads_Suppressor_From_Beginning As Boolean

    'Preferences
    Public g_s_ParallelSearch_Name1 As String
    Public g_s_ParallelSearch_String1 As String
    Public g_s_ParallelSearch_Name2 As String
    Public g_s_ParallelSearch_String2 As String
    Public g_bo_Record_Visual_History_on_the_Parallel_Search_form As Boolean
    Public g_s_TabsOverloadStrategy As String
    Public g_l_WaitBeforeFavoritesLoad As Long

    'History
    Public g_s_Folder_Visual_History As String = ""
    Public g_bo_BookmarksBarVisible As Boolean = False
    Public g_s_SearchEngineName As String = ""
    Public g_s_SearchEngineQueryString As String = ""
    Public g_s_ReferencesName As String = ""
    Public g_s_ReferencesQueryString As String



    Public g_bo_InPrivate As Boolean = False

    Public g_l_HelpHwnd As Long
    Public g_s_InitialPassword As String
    Public g_sNickName As String
    Public g_s_DBPassword As String = ""


    Public g_s_Folder_Quotes_Database As String
    ''' <summary>
    ''' Only the short database file names are fixed here; the location fields next to them start
    ''' empty (m_MZBDBPath) or unset (g_s_Folder_Quotes_Database).
    ''' </summary>
    Public m_QuotesDBShortName As String = "quotes.mdb"
    Public m_MZBDBShortName As String = "galnenex.mdb"
    Public m_MZBDBPath As String = ""
    Public g_con_quotes_string As String

    ''' <summary>
    ''' This fixed folder stays in place unless startup code replaces it, so code that reads it
    ''' early sees this literal path.
    ''' </summary>
    Public g_s_Folder_Databases As String = "C:\Development"
    Public g_s_Folder_CachePath As String

    Public g_lVideosFormTop As Long
    Public g_lVideosFormLeft As Long
    Public g_lVideosFormWidth As Long
    Public g_lVideosFormHeight As Long

    Public g_s_Folder_Plugins As String

    Public g_s_Folder_Application As String
    Public g_s_Folder_Icons As String
    Public g_s_Folder_Presets As String
    Public g_s_Folder_Saved_pages As String
    Public g_s_Folder_Comments As String
    Public g_s_Folder_ExportAndImport As String
    Public g_s_Folder_Toolbar As String
    Public g_s_Skin_Location As String
    Public g_s_Skin_Name As String

    Public g_s_Folder_Quotes As String
    Public g_s_Folder_My_Screenshots As String
    Public g_s_Folder_License As String

    Public g_s_LicenceKey As String
    Public g_s_HardwareKey As String

    Public g_bo_DisplayCleaningSummaryAtTheEnd As Boolean
    Public g_con_string_hosts As String
    Public g_bo_Hide_message_about_saved_quote_location As Boolean
    Public g_s_Headers As String
    Public g_s_Password As String
    Public g_s_PCPassword As String
    Public g_bo_ParentalControlEnabled As Boolean
    Public g_con_string As String
    Public g_bo_EndProgram As Boolean

    Public g_bo_DeleteHistory_At_The_End As Boolean
    Public g_bo_DeleteTempFiles_At_The_End As Boolean
    Public g_bo_DeleteCookies_At_The_End As Boolean

    ''' <summary>
    ''' This field has no As clause, and neither do the four page addresses below, so all five are
    ''' typed Object. The {0} slot in the text is a String.Format placeholder for the version part,
    ''' while g_userAgent holds one string with that part already filled in.
    ''' </summary>
    Public g_userAgentTemplate = "Mozilla/5.0 (Windows NT 6.1) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/{0} Safari/537.36"
    Public g_userAgent As String = "Mozilla/5.0 (Windows NT 6.1) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/63.0.3239.94 Safari/537.36"

    ''' <summary>
    ''' Each search address ends exactly where the search term belongs, so appending the term to the
    ''' prefix builds the full query address.
    ''' </summary>
    Public g_searchInGoogle As String = "http://www.google.com/search?q="
    Public g_searchInBing As String = "http://www.bing.com/search?q="
    Public g_searchInAmazon As String = "http://www.amazon.com/s/?url=search-alias%3Daps&field-keywords="
    Public g_searchIneBay As String = "http://www.ebay.com/sch/i.html?_nkw="
    Public g_searchInWikipedia As String = "http://en.wikipedia.org/wiki/"
    Public g_searchInYouTube As String = "http://www.youtube.com/results?search_query="

    Public g_presetsPage = "http://www.store-browser.example/index.php?page=presets"
    Public g_videosPage = "http://www.store-browser.example/videos.php"
    Public g_helpPage = "http://www.store-browser.example/index.php?page=faq"
    Public g_advertiseBusiness = "http://www.store-browser.example/index.php?page=advertising"

    ''' <summary>
    ''' The array is Nothing until something assigns it, so code that loops over the blocked words
    ''' has to check for that first.
    ''' </summary>
    Public g_s_BlockedWords() As String

End Module
