Option Explicit On
Imports EO.WebBrowser

Imports System.IO
Imports System.Management
Imports System.Diagnostics
Imports System.Threading
Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Threading
Imports System.Security.AccessControl
Imports System.Security.Principal

Public Class App
    Inherits System.Windows.Application

    ''' <summary>
    ''' Holds the window from the latest NewMainWindow call. It is reset to Nothing on each call and
    ''' stays Nothing when the startup option window is shown instead of a MainWindow.
    ''' </summary>
    Public mainWnd As MainWindow
    ''' <summary>
    ''' The constructor sets this, so it refers to the most recently constructed App. Current_Exit
    ''' reaches the startup logic through it.
    ''' </summary>
    Public Shared Instance As App = Nothing
    Public Shared m_startupMessageBox As CustomMessageBox
    Public Shared Name As String = "Dortelio"
    Public Shared EOEngine As EO.WebEngine.Engine
    ''' <summary>
    ''' Filled in Application_Startup before VisibleMode starts, because CreateRegistrySubKeys
    ''' writes this path into the file-open command.
    ''' </summary>
    Private Shared m_exePath As String
    Private Shared m_ExeDir As String
    Private m_strAppData As String
    ''' <summary>
    ''' The first numbered child executable path that VisibleModeThread could claim. It is handed to
    ''' the EO runtime. The unhandled-exception handler also uses it to recognise the "file in use"
    ''' error left by an earlier worker.
    ''' </summary>
    Private Shared m_WorkerProcessExecutable As String

    ''' <summary>
    ''' A one-shot timer. Its callback re-arms it after a failed load and disarms it after a full
    ''' success.
    ''' </summary>
    Private m_AdsAndSponsoredGroupsLoadingTimer As Timer

    Public m_startupWindow As StartupOption = Nothing

    ''' <summary>
    ''' Set by an "incognito" command-line argument. It forces NewMainWindow to open a MainWindow
    ''' directly and is passed to that window's constructor.
    ''' </summary>
    Private incognito As Boolean = False
    ''' <summary>
    ''' Set by an "invisible" argument. It selects InvisibleMode at startup, skips the worker and
    ''' semaphore cleanup at exit, and makes the updater run silently without asking.
    ''' </summary>
    Private Shared m_invisibleMode As Boolean = False

    ''' <summary>
    ''' Handle of the named semaphore opened or created in VisibleModeThread. Zero means no handle
    ''' is held. Current_Exit closes it only outside invisible mode.
    ''' </summary>
    Private m_semaphore As IntPtr = 0
    ''' <summary>
    ''' True when the named semaphore already existed at startup. In that case this process leaves
    ''' the private-mode cache folders untouched, and only a process that created the semaphore
    ''' deletes them.
    ''' </summary>
    Private m_otherInstancesExist As Boolean = False
    ''' <summary>
    ''' Raised by CheckNewVersionAvailability and consumed and cleared by
    ''' UpdateBrowserVersionIfNeed.
    ''' </summary>
    Private m_needToRunUpdater As Boolean = False

    Private m_firstTimeStartingWindow As FirstTimeStartingWindow = Nothing

    ''' <summary>
    ''' Becomes True only as the last step of VisibleModeThread, just before InitializedEvent. The
    ''' invisible-mode path never sets it.
    ''' </summary>
    Private m_initialized As Object = False

    Public m_bookmarksLogic As New BookmarksPanelLogic
    Public m_startupLogic As New StartupLogic

    Public Shared Property ExeDir As String
        Get
            Return m_ExeDir
        End Get
        Private Set(value As String)
            m_ExeDir = value
        End Set
    End Property
    Public Shared ReadOnly Property IsInvisibleMode As Boolean
        Get
            Return m_invisibleMode
        End Get
    End Property

    Public ReadOnly Property Initialized As Boolean
        Get
            Return m_initialized
        End Get
    End Property

    ''' <summary>
    ''' Publishes the single application object through the shared Instance field as soon as WPF
    ''' constructs it.
    ''' </summary>
    Public Sub New()
        Instance = Me
    End Sub

    ''' <summary>
    ''' Both windows are placed off-screen at Left -10000, hidden and kept out of the taskbar.
    ''' WindowStartupLocation is Manual so that the Left value is honoured. This path does not run
    ''' VisibleModeThread, so the engine options, the worker executable and the semaphore are never
    ''' set up here.
    ''' </summary>
    Private Sub InvisibleMode()
        Dim st As New StartupOption
        st.ShowInTaskbar = False
        st.Left = -10000
        st.WindowStartupLocation = WindowStartupLocation.Manual
        st.Visibility = Visibility.Hidden
        st.Show()

        Dim wnd As New MainWindow(False, False, False)
        wnd.ShowInTaskbar = False
        wnd.Visibility = Visibility.Hidden
        wnd.Left = -10000
        wnd.WindowStartupLocation = WindowStartupLocation.Manual
        wnd.Show()
    End Sub

    ''' <summary>
    ''' Engine setup runs on a separate thread while the first window is built on the UI thread.
    ''' Nothing here orders the two, so callers that need the configured engine rely on Initialized
    ''' or InitializedEvent.
    ''' </summary>
    Private Sub VisibleMode(mImportFileName As String, mFileName As String)
        Dim thrdVisibleMode As New System.Threading.Thread(AddressOf VisibleModeThread)
        thrdVisibleMode.Start()
        NewMainWindow(mImportFileName, mFileName:=mFileName)
    End Sub

    ''' <summary>
    ''' Runs on the plain thread started by VisibleMode. It sets browser and engine defaults, marks
    ''' the running instance, claims a worker executable, resets session globals, registers the file
    ''' type, starts the hosts and version checks, arms the ads timer and builds the shortcuts page.
    ''' Only then does it set the Initialized flag and raise InitializedEvent. That event is raised
    ''' on this background thread, so WPF objects touched by handlers must be reached through their
    ''' Dispatcher.
    ''' </summary>
    Private Sub VisibleModeThread()
        If Not CheckBrowserIsAlreadyInitialized(m_strAppData) Then
            m_firstTimeStartingWindow = New FirstTimeStartingWindow
            m_firstTimeStartingWindow.Show()
        End If

        EO.Base.Runtime.EnableEOWP = True

        ' These options become the default for browsers of the default engine once
        ' SetDefaultBrowserOptions is called below. They allow script, DOM paste and clipboard
        ' access.
        Dim optBrowser As New EO.WebEngine.BrowserOptions
        optBrowser.AllowJavaScript = True
        optBrowser.AllowJavaScriptDOMPaste = True
        optBrowser.AllowJavaScriptAccessClipboard = True

        ' The named semaphore is a cross-process marker. Opening it succeeds only while another
        ' process still holds a handle with this name. Otherwise this process creates it with an
        ' initial and maximum count of 1.
        Dim strSemaphoreName As String = "DortelioSemaphore"

        m_semaphore = Win32.OpenSemaphore(&H1F0003, False, strSemaphoreName)
        ' A zero handle means the open failed, so this process creates the semaphore and treats
        ' itself as the only running instance.
        If m_semaphore = 0 Then
            Dim lssa As New Win32.SecurityAttributes
            lssa.bInheritHandle = True
            m_semaphore = Win32.CreateSemaphore(0, 1, 1, strSemaphoreName)
            m_otherInstancesExist = False

        Else
            m_otherInstancesExist = True
        End If

        ' Private-mode cache folders are removed only by the first instance, so folders belonging
        ' to another running instance stay in place.
        If Not m_otherInstancesExist Then
            CleanOldPrivateModeFiles()
        End If

        EO.WebEngine.EngineOptions.Default.SetDefaultBrowserOptions(optBrowser)
        EO.WebEngine.EngineOptions.Default.DisableGPU = True
        Dim disableSpellChecker As Boolean = EO.WebEngine.EngineOptions.Default.DisableSpellChecker

        ' This is the CP folder set up by SetDirectoryVariables. CleanOldPrivateModeFiles scans
        ' the same folder for PR_ subfolders.
        EO.WebEngine.EngineOptions.Default.CachePath = GlobalVariables.g_s_Folder_CachePath
        Dim strCachePath = EO.WebEngine.EngineOptions.Default.CachePath

        ' Worker executables live in a two-level folder under local application data. Both levels
        ' are created when missing. Current_Exit deletes files from this same folder.
        Dim strPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
        strPath += "\GALNENEX2\"
        If Not Directory.Exists(strPath) Then Directory.CreateDirectory(strPath)

        strPath += "\GALNENEX\"
        If Not Directory.Exists(strPath) Then Directory.CreateDirectory(strPath)

        ' Tries the names numbered 1 to 32 and deletes every existing file. A file that cannot be
        ' deleted, such as one still in use, is skipped by Continue Do, which still evaluates the
        ' loop condition. The first number whose file is absent or deleted becomes the worker
        ' path. Example: files 1 and 2 locked and 3 deletable gives number 3, and files 4 to 32
        ' are still deleted. If all 32 are locked, the path is left unset.
        Dim i As Integer = 0
        Dim strFileName As String
        Dim ex As New Exception
        Dim isWorkerInited As Boolean
        Do
            i += 1

            strFileName = "dortelio_child_" + CStr(i) + ".exe"

            If File.Exists(strPath + strFileName) Then
                Try
                    File.Delete(strPath + strFileName)
                Catch ex3 As Exception
                    ex = ex3
                    Continue Do
                End Try
            End If

            If Not isWorkerInited Then
                m_WorkerProcessExecutable = strPath + "dortelio_child_" + CStr(i) + ".exe"
                isWorkerInited = True

            End If
        Loop While i < 32

        EO.Base.Runtime.InitWorkerProcessExecutable(m_WorkerProcessExecutable)

        ' Adds the plugins folder from SetDirectoryVariables as an extra plugin location, and
        ' enables proprietary media formats.
        EO.WebEngine.Engine.Default.Options.AdditionalPluginsDirs = New String() {GlobalVariables.g_s_Folder_Plugins}
        EO.WebEngine.Engine.Default.Options.AllowProprietaryMediaFormats()

        ' The session start time is later used by Current_Exit as the lower bound when deleting
        ' this session's history. The blocked-ads counter also restarts here.
        GlobalVariables.g_dtmAppStartTime = Now
        GlobalVariables.g_l_Ads_Blocked = 0
        GlobalVariables.g_bo_DisplayCleaningSummaryAtTheEnd = True
        GlobalVariables.g_bo_ParentalControlEnabled = False

        ' Registers the file association under HKCU using m_exePath, which Application_Startup set
        ' before this thread was started.
        CreateRegistrySubKeys(m_exePath)

        EO.WebEngine.Engine.CleanUpCacheFolders(CType(0, EO.WebEngine.CacheFolderCleanUpPolicy))
        ' 0: no remote debugging port, so no other process can take control of the pages.
        EO.WebEngine.Engine.Default.Options.RemoteDebugPort = 0

        ' Registers "sample" as a custom URL scheme with the default engine.
        EO.WebEngine.Engine.Default.Options.RegisterCustomSchemes(New String() {"sample"})
        ' Whatever text the download returns is placed into g_userAgentTemplate via String.Format,
        ' so the template's {0} slot receives it unchanged.
        Dim strVersion As String = modMain.GetUrlSource("http://downloads.example/files/Version_For_User_Agent.txt", ex)
        GlobalVariables.g_userAgent = String.Format(GlobalVariables.g_userAgentTemplate, strVersion)

        ' The hosts check runs on its own thread. The version check runs here, synchronously, and
        ' only raises m_needToRunUpdater. Acting on it is left to UpdateBrowserVersionIfNeed.
        CheckNewHostsDatabaseAvailability()
        CheckNewVersionAvailability()

        ' The first tick comes after 10 seconds. The period is Infinite, so the timer fires once
        ' unless the callback calls Change again.
        m_AdsAndSponsoredGroupsLoadingTimer = New Timer(AddressOf AdsAndSponsoredGroupsLoadingTimerThreadCall, Nothing, 10000, Timeout.Infinite)

        ' The shortcuts page is built on another thread so that raising InitializedEvent does not
        ' wait for it.
        Dim shortcutsPageThread As New Thread(AddressOf ThreadShortcutsPage)
        shortcutsPageThread.Start()

        m_initialized = True

        RaiseEvent InitializedEvent()
    End Sub

    Private Sub ThreadShortcutsPage()
        EmptyPageWithLinks.GetInstance.BuildEmptyPage()
    End Sub

    ''' <summary>
    ''' The timer invokes this on a thread-pool thread. There CheckAccess is False, so the method
    ''' re-invokes itself synchronously through the Dispatcher, and the three loaders always run on
    ''' the UI thread. One Database object is shared by all three. Any loader that reports failure
    ''' re-arms the timer for another try in 10 seconds. Example: favorites succeed but sponsored
    ''' groups fail. The retry re-arms, and the favorites loader then reports success without
    ''' fetching, because its timestamp is now under an hour old.
    ''' </summary>
    Private Sub AdsAndSponsoredGroupsLoadingTimerThreadCall(ByVal obj As Object)
        Dim db As New Database
        Dim ex As Exception = Nothing
        Dim strXml As String = ""
        Dim bAdsForFavoritesParsedSuccessfully As Boolean
        Dim bAdsForAddSiteParsedSuccessfully As Boolean
        Dim bSponsoredGroupsSuccessfully As Boolean

        If Me.Dispatcher.CheckAccess Then
            Debug.Print("AdsAndSponsoredGroupsLoadingTimerThreadCall: " + CStr(Now))
            LoadAdsForFavorites(strXml, bAdsForFavoritesParsedSuccessfully, ex, db)
            LoadAdsForNewPage(strXml, bAdsForAddSiteParsedSuccessfully, ex, db)
            LoadSponsoredGroup(strXml, bSponsoredGroupsSuccessfully, ex, db)

            If bAdsForFavoritesParsedSuccessfully = False Or
                bAdsForAddSiteParsedSuccessfully = False Or
                bSponsoredGroupsSuccessfully = False Then
                m_AdsAndSponsoredGroupsLoadingTimer.Change(10000, Timeout.Infinite)
                Debug.Print("Ads or sponsored groups were not loaded")
            Else
                m_AdsAndSponsoredGroupsLoadingTimer.Change(Timeout.Infinite, Timeout.Infinite)
                Debug.Print("Ads or sponsored groups were loaded successfully")
            End If
        Else
            Me.Dispatcher.Invoke(New Action(Of Object)(AddressOf AdsAndSponsoredGroupsLoadingTimerThreadCall), obj)
        End If


    End Sub

    ''' <summary>
    ''' Fetches only when DateDiff counts at least one hour boundary since the last successful load.
    ''' DateDiff counts boundaries crossed, so 10:59 to 11:00 already counts as 1. On a successful
    ''' parse into category 0, it stores the time in memory and in the Options table. On a failed
    ''' parse the ByRef flag stays at the caller's False.
    ''' </summary>
    Private Sub LoadAdsForFavorites(strXml As String, ByRef bAdsForFavoritesParsedSuccessfully As Boolean, ex As Exception, db As Database)
        If DateDiff("h", GlobalVariables.g_dtm_Date_Last_Load_Of_Ads_For_Favorites, Now) >= 1 Then
            strXml = modMain.GetUrlSource("http://downloads.example/files/Ads.txt", ex)

            If db.ParseAndInsertXml(strXml, 0) Then
                GlobalVariables.g_dtm_Date_Last_Load_Of_Ads_For_Favorites = Now
                db.ActionQuery("UPDATE [Options] SET [g_dtm_Date_Last_Load_Of_Ads_For_Favorites] = '" + CStr(GlobalVariables.g_dtm_Date_Last_Load_Of_Ads_For_Favorites) + "'")
                bAdsForFavoritesParsedSuccessfully = True
            Else

            End If
        Else
            bAdsForFavoritesParsedSuccessfully = True
        End If
    End Sub

    ''' <summary>
    ''' Works the same way as LoadAdsForFavorites, but parses into category 1 and keeps its own
    ''' timestamp and Options column.
    ''' </summary>
    Private Sub LoadAdsForNewPage(strXml As String, ByRef bAdsForAddSiteParsedSuccessfully As Boolean, ex As Exception, db As Database)
        If DateDiff("h", GlobalVariables.g_dtm_Date_Last_Load_Of_Ads_For_AddSite, Now) >= 1 Then
            strXml = modMain.GetUrlSource("http://downloads.example/files/Ads_For_Add_New_Page.txt", ex)
            If db.ParseAndInsertXml(strXml, 1) Then
                GlobalVariables.g_dtm_Date_Last_Load_Of_Ads_For_AddSite = Now
                db.ActionQuery("UPDATE [Options] SET [g_dtm_Date_Last_Load_Of_Ads_For_AddSite] = '" + CStr(GlobalVariables.g_dtm_Date_Last_Load_Of_Ads_For_AddSite) + "'")
                bAdsForAddSiteParsedSuccessfully = True
            Else

            End If
        Else
            bAdsForAddSiteParsedSuccessfully = True
        End If
    End Sub

    ''' <summary>
    ''' Inside the hourly window, this fetches numbered files 1, 2, 3 and so on. The loop ends only
    ''' when GetUrlSource leaves an exception in ex. Each fetched text is written to disk and then
    ''' parsed, and a single successful parse is enough to set the flag. The timestamp is saved only
    ''' if at least one file was fetched and one parsed. Example: files 1 and 2 fetched and file 3
    ''' failing gives i = 2.
    ''' </summary>
    Private Sub LoadSponsoredGroup(strXml As String, ByRef bSponsoredGroupsSuccessfully As Boolean, ex As Exception, db As Database)
        If DateDiff("h", GlobalVariables.g_dtm_Date_Last_Load_Of_Sponsored_Groups, Now) >= 1 Then
            Dim i As Integer = 0
            Do
                ' ex is cleared on each pass so that an exception from an earlier file cannot end
                ' the loop early.
                ex = Nothing
                strXml = modMain.GetUrlSource("http://downloads.example/files/Sponsored_group_" + CStr(i + 1) + ".txt", ex)
                If Not ex Is Nothing Then
                    Exit Do
                End If
                System.IO.File.WriteAllText(GlobalVariables.g_s_Folder_ExportAndImport + "Sponsored_group_" + CStr(i + 1) + ".txt", strXml)
                If db.ParseAndInsertXml2(strXml) Then
                    bSponsoredGroupsSuccessfully = True
                Else

                End If
                i += 1

            Loop While True
            If i > 0 And bSponsoredGroupsSuccessfully Then
                GlobalVariables.g_dtm_Date_Last_Load_Of_Sponsored_Groups = Now
                db.ActionQuery("UPDATE [Options] SET [g_dtm_Date_Last_Load_Of_Sponsored_Groups] = '" + CStr(GlobalVariables.g_dtm_Date_Last_Load_Of_Sponsored_Groups) + "'")
                bSponsoredGroupsSuccessfully = True
            End If
        Else
            bSponsoredGroupsSuccessfully = True
        End If
    End Sub

    Private Sub CheckNewVersionAvailability()
        Dim currentVersion As Version = Reflection.Assembly.GetEntryAssembly().GetName.Version
        Dim ex As New Exception
        Dim strVersion As String = GetUrlSource("http://downloads.example/files/Dortelio_Version.txt", ex)
        If strVersion <> "" Then
            Dim newVersion As New Version(strVersion)
            If newVersion.CompareTo(currentVersion) > 0 Then
                m_needToRunUpdater = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Starts updater.exe by its bare file name, the same relative name that
    ''' UpdateBrowserVersionIfNeed checks for and downloads to. It passes "x86", plus " silent" in
    ''' invisible mode.
    ''' </summary>
    Private Sub RunUpdater()
        Dim strInvisible As String = ""
        If m_invisibleMode Then strInvisible = " silent"
        Process.Start("updater.exe", "x86" + strInvisible)
    End Sub


    Private Sub CheckNewHostsDatabaseAvailability()
        Dim thrdCheckNewHostsDatabase As New Thread(AddressOf CheckNewHostsDatabaseAvailabilityThread)
        thrdCheckNewHostsDatabase.Start()
    End Sub

    ''' <summary>
    ''' Replaces the local hosts database when any of these holds: the database file is missing, the
    ''' server version text is empty, there is no local version file, or the server date is later
    ''' than the local one. Equal or earlier dates keep the current file. Version texts are compared
    ''' as dates through GetDateByHostString.
    ''' </summary>
    Private Sub CheckNewHostsDatabaseAvailabilityThread()
        Dim strCurrentHostsPath As String = GlobalVariables.g_s_Folder_Databases + "\hosts.mdb"
        Dim strCurrentHostsVersionPath As String = GlobalVariables.g_s_Folder_Databases + "\hosts_version.txt"
        Dim strHostsVersion As String = ""
        Dim bReplaceDatabase As Boolean = False

        If System.IO.File.Exists(strCurrentHostsPath) Then
            Dim currentFileDate As DateTime = System.IO.File.GetLastWriteTimeUtc(strCurrentHostsPath)
            Dim strUrlToCheckNewVersion As String = "http://www.downloads.example/files/hosts_version.txt"
            Dim ex As New Exception
            strHostsVersion = GetUrlSource(strUrlToCheckNewVersion, ex)

            ' The fetched version text is published even when it is empty.
            GlobalVariables.g_s_Hosts_version = strHostsVersion

            If strHostsVersion.Length > 0 Then
                Dim dateNew As DateTime = GetDateByHostString(strHostsVersion)
                Dim str As String = dateNew.ToString
                str = str
                If System.IO.File.Exists(strCurrentHostsVersionPath) Then
                    Dim dateOld As DateTime = GetDateByHostString(System.IO.File.ReadAllText(strCurrentHostsVersionPath))
                    If dateNew.CompareTo(dateOld) > 0 Then
                        bReplaceDatabase = True
                    End If
                Else
                    bReplaceDatabase = True
                End If
            Else
                bReplaceDatabase = True
            End If

        Else
            bReplaceDatabase = True
        End If

        ' The download goes to a temporary file first, so the current database is only touched
        ' after a successful transfer. The delete-and-move is retried every 5 seconds, with no
        ' limit, until it succeeds, for example once another connection releases the file. Only
        ' after that is the new version text recorded.
        If bReplaceDatabase Then
            Dim strHostsLink As String = "http://www.downloads.example/files/hosts.mdb.txt"
            Dim strTempFileName As String = System.IO.Path.GetTempFileName()
            If DownloadFile(strHostsLink, strTempFileName) Then

                Dim bTryAgain As Boolean = True
                While bTryAgain
                    Try
                        System.IO.File.Delete(strCurrentHostsPath)
                        System.IO.File.Move(strTempFileName, strCurrentHostsPath)
                        bTryAgain = False
                    Catch ex As Exception
                        Thread.Sleep(5000)
                    End Try
                End While
                System.IO.File.WriteAllText(strCurrentHostsVersionPath, strHostsVersion)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Copies the databases shipped beside the executable into the data folder, but only where the
    ''' destination is missing, so existing user data is never overwritten. It requires AppStartPath
    ''' and the folder globals, which Application_Startup sets first.
    ''' </summary>
    Private Sub ReplaceDatabasesIfNeed()
        ReplaceFileIfNotExists(AppStartPath + "\GALNENEX.mdb", GlobalVariables.g_s_Folder_Databases + "\GALNENEX.mdb")
        ReplaceFileIfNotExists(AppStartPath + "\Quotes.mdb", GlobalVariables.g_s_Folder_Databases + "\Quotes.mdb")
        ReplaceFileIfNotExists(AppStartPath + "\Hosts.mdb", GlobalVariables.g_s_Folder_Databases + "\Hosts.mdb")
        ReplaceFileIfNotExists(AppStartPath + "\hosts_version.txt", GlobalVariables.g_s_Folder_Databases + "\hosts_version.txt")
    End Sub

    Private Sub ReplaceFileIfNotExists(sourceFile As String, destinationFile As String)
        If System.IO.File.Exists(sourceFile) And Not System.IO.File.Exists(destinationFile) Then
            System.IO.File.Copy(sourceFile, destinationFile)
        End If
    End Sub

    ''' <summary>
    ''' Reads both explicit and inherited rules from the HKEY_CLASSES_ROOT ACL. It returns True as
    ''' soon as a rule for the current user's account name grants CreateSubKey. If none does, it
    ''' repeats the test for every group of the user, translating each group SID to an account name
    ''' for every rule.
    ''' </summary>
    Private Function CheckRegistryPermission() As Boolean
        Dim hk As RegistryKey = Registry.ClassesRoot
        Dim acl As RegistrySecurity = hk.GetAccessControl
        Dim Rules As Object = acl.GetAccessRules(True, True, GetType(Security.Principal.NTAccount))

        Dim CurrentUser = System.Security.Principal.WindowsIdentity.GetCurrent
        Dim ar As Security.AccessControl.RegistryAccessRule
        For i As Integer = 0 To Rules.count - 1
            ar = Rules(i)
            If CurrentUser.Name = ar.IdentityReference.Value Then
                If (ar.RegistryRights And RegistryRights.CreateSubKey) <> 0 Then Return True

            End If
        Next

        Dim gs As IdentityReferenceCollection = CurrentUser.Groups
        For i As Integer = 0 To Rules.count - 1
            ar = Rules(i)
            For ng As Integer = 0 To CurrentUser.Groups.Count - 1
                Dim strGroupName As String = New System.Security.Principal.SecurityIdentifier(gs(ng).Value).Translate(GetType(System.Security.Principal.NTAccount)).ToString
                If strGroupName = ar.IdentityReference.ToString Then
                    If (ar.RegistryRights And RegistryRights.CreateSubKey) <> 0 Then Return True
                End If
            Next
        Next

        Return False
    End Function

    Private Sub CreateDirectoryIfNotExists(ByVal str As String)
        If Not Directory.Exists(str) Then
            Directory.CreateDirectory(str)
        End If
    End Sub

    ''' <summary>
    ''' Parents are listed before children. CP is also the browser cache folder, and its existence
    ''' is what CheckBrowserIsAlreadyInitialized tests.
    ''' </summary>
    Private Sub CreateProgramDirectories(ByVal strAppData As String)
        CreateDirectoryIfNotExists(strAppData + "\GALNENEX")
        CreateDirectoryIfNotExists(strAppData + "\GALNENEX\Dortelio")
        CreateDirectoryIfNotExists(strAppData + "\GALNENEX\Dortelio\Databases")
        CreateDirectoryIfNotExists(strAppData + "\GALNENEX\Dortelio\Comments")
        CreateDirectoryIfNotExists(strAppData + "\GALNENEX\Dortelio\ExportAndImport")
        CreateDirectoryIfNotExists(strAppData + "\GALNENEX\Dortelio\Icons")
        CreateDirectoryIfNotExists(strAppData + "\GALNENEX\Dortelio\My Screenshots")
        CreateDirectoryIfNotExists(strAppData + "\GALNENEX\Dortelio\Presets")
        CreateDirectoryIfNotExists(strAppData + "\GALNENEX\Dortelio\Quotes")
        CreateDirectoryIfNotExists(strAppData + "\GALNENEX\Dortelio\Saved pages")
        CreateDirectoryIfNotExists(strAppData + "\GALNENEX\Dortelio\Toolbar")
        CreateDirectoryIfNotExists(strAppData + "\GALNENEX\Dortelio\Visual History")
        CreateDirectoryIfNotExists(strAppData + "\GALNENEX\Dortelio\Plugins")
        CreateDirectoryIfNotExists(strAppData + "\GALNENEX\Dortelio\CP")
    End Sub

    ''' <summary>
    ''' Under HKCU\Software\Classes, this maps the app's file extension to a ProgID whose open
    ''' command runs the executable with the quoted "%l" file name. Application_Startup treats any
    ''' argument with that extension as the import file, which closes the loop.
    ''' </summary>
    Private Sub CreateRegistrySubKeys(ByVal exePath As String)
        Dim key As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Classes\.galnenex")
        key.SetValue("", "GALNENEX", RegistryValueKind.String)

        key = Registry.CurrentUser.CreateSubKey("Software\Classes\GALNENEX\shell\(Default)")
        key.SetValue("", """" + exePath + """ ""%l"" ", RegistryValueKind.String)

        key = Registry.CurrentUser.CreateSubKey("Software\Classes\GALNENEX\shell\open\command")
        key.SetValue("", """" + exePath + """ ""%l"" ", RegistryValueKind.String)
    End Sub

    ''' <summary>
    ''' None of these paths ends with a backslash, so callers add one, as in the "\hosts.mdb" used
    ''' by the hosts check. The quotes database shares the Databases folder, and the license folder
    ''' is the product root.
    ''' </summary>
    Private Sub SetDirectoryVariables(ByVal strAppData As String)
        GlobalVariables.g_s_Folder_CachePath = strAppData + "\GALNENEX\Dortelio\CP"
        GlobalVariables.g_s_Folder_Comments = strAppData + "\GALNENEX\Dortelio\Comments"
        GlobalVariables.g_s_Folder_Databases = strAppData + "\GALNENEX\Dortelio\Databases"
        GlobalVariables.g_s_Folder_ExportAndImport = strAppData + "\GALNENEX\Dortelio\ExportAndImport"
        GlobalVariables.g_s_Folder_Icons = strAppData + "\GALNENEX\Dortelio\Icons"
        GlobalVariables.g_s_Folder_License = strAppData + "\GALNENEX\Dortelio"
        GlobalVariables.g_s_Folder_My_Screenshots = strAppData + "\GALNENEX\Dortelio\My Screenshots"
        GlobalVariables.g_s_Folder_Presets = strAppData + "\GALNENEX\Dortelio\Presets"
        GlobalVariables.g_s_Folder_Quotes = strAppData + "\GALNENEX\Dortelio\Quotes"
        GlobalVariables.g_s_Folder_Quotes_Database = strAppData + "\GALNENEX\Dortelio\Databases"
        GlobalVariables.g_s_Folder_Saved_pages = strAppData + "\GALNENEX\Dortelio\Saved pages"

        GlobalVariables.g_s_Folder_Visual_History = strAppData + "\GALNENEX\Dortelio\Visual History"
        GlobalVariables.g_s_Folder_Plugins = strAppData + "\GALNENEX\Dortelio\Plugins"
    End Sub

    ''' <summary>
    ''' Needs SetDirectoryVariables and g_s_DBPassword set first. The hosts connection string does
    ''' not use g_s_DBPassword.
    ''' </summary>
    Private Sub BuildConnectionStrings()
        GlobalVariables.g_con_string = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + GlobalVariables.g_s_Folder_Databases + "\GALNENEX.mdb;Jet OLEDB:Database Password=" + GlobalVariables.g_s_DBPassword + ";"
        GlobalVariables.g_con_string_hosts = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + GlobalVariables.g_s_Folder_Databases + "\hosts.mdb;Jet OLEDB:Database Password=;"
        GlobalVariables.g_con_quotes_string = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + GlobalVariables.g_s_Folder_Databases + "\Quotes.mdb;Jet OLEDB:Database Password=" + GlobalVariables.g_s_DBPassword + ";"
    End Sub

    ''' <summary>
    ''' English month names in calendar order, so an index plus 1 is the month number.
    ''' </summary>
    Private Function GetMonthsList() As ArrayList
        Dim oMonthsList As ArrayList = New ArrayList
        oMonthsList.Add("January")
        oMonthsList.Add("February")
        oMonthsList.Add("March")
        oMonthsList.Add("April")
        oMonthsList.Add("May")
        oMonthsList.Add("June")
        oMonthsList.Add("July")
        oMonthsList.Add("August")
        oMonthsList.Add("September")
        oMonthsList.Add("October")
        oMonthsList.Add("November")
        oMonthsList.Add("December")
        Return oMonthsList
    End Function

    ''' <summary>
    ''' Expects text shaped Month-Day-Year. The day is read from the two characters after the month
    ''' and its separator, with a trailing '-' trimmed for one-digit days. The year is taken from
    ''' the last four characters. Example: "May-7-" followed by a year gives Substring(4, 2) = "7-",
    ''' which trims to day 7. Text without a known month prefix yields 1900-01-01, which any parsed
    ''' date compares as later than.
    ''' </summary>
    Private Function GetDateByHostString(str As String) As DateTime
        Dim oMonthsList As ArrayList = GetMonthsList()
        Dim dtm As New DateTime(1900, 1, 1)
        For Each mth As String In oMonthsList
            If str.StartsWith(mth) Then
                Dim iMonth As Integer = oMonthsList.IndexOf(mth) + 1
                Dim iDay As Integer = Integer.Parse(str.Substring(mth.Length + 1, 2).TrimEnd("-"c))
                Dim iYear As Integer = Integer.Parse(str.Substring(str.Length - 4, 4))
                dtm = New DateTime(iYear, iMonth, iDay)
                Exit For
            End If
        Next
        Return dtm
    End Function

    ''' <summary>
    ''' Builds the same Month-Day-Year shape without zero padding, so month 5 and day 7 start as
    ''' "May-7-".
    ''' </summary>
    Private Function GetHostStringByDate(d As DateTime) As String
        Dim oMonthsList As ArrayList = GetMonthsList()
        Return oMonthsList(d.Month - 1) + "-" + d.Day.ToString + "-" + d.Year.ToString
    End Function

    ''' <summary>
    ''' Raised from VisibleModeThread after m_initialized is set, on that background thread.
    ''' </summary>
    Public Event InitializedEvent()

    ''' <summary>
    ''' The order matters. Licenses are added before any EO object, and folders are created before
    ''' their paths are published. The password is set before the connection strings, and
    ''' AppStartPath before ReplaceDatabasesIfNeed. Arguments are matched case-insensitively. When
    ''' several arguments fall in the same case, the last one wins.
    ''' </summary>
    Private Sub Application_Startup(ByVal sender As System.Object, ByVal e As System.Windows.StartupEventArgs)
        Dim mImportFileName As String = String.Empty
        Dim strFileName As String = String.Empty

        AddLicenses()

        ' Registers global handling for UI-thread exceptions and the exit cleanup before any
        ' window exists.
        AddHandler System.Windows.Application.Current.DispatcherUnhandledException, AddressOf Me.Current_DispatcherUnhandledException
        AddHandler System.Windows.Application.Current.Exit, AddressOf Me.Current_Exit

        For Each strArgument As String In e.Args
            If strArgument.ToLower.EndsWith(".galnenex") Then
                mImportFileName = strArgument
            ElseIf strArgument.ToLower = "incognito" Then
                incognito = True
            ElseIf strArgument.ToLower = "invisible" Then
                m_invisibleMode = True
            Else
                strFileName = strArgument
            End If
        Next

        m_strAppData = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)

        CreateProgramDirectories(m_strAppData)
        SetDirectoryVariables(m_strAppData)

        GlobalVariables.g_s_DBPassword = ""
        BuildConnectionStrings()

        ' CodeBase is a file URI. Uri.LocalPath turns it into an ordinary path for the directory
        ' lookup and the registry command.
        m_exePath = System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase
        m_exePath = New Uri(m_exePath).LocalPath

        ExeDir = System.IO.Path.GetDirectoryName(m_exePath)
        AppStartPath = ExeDir

        ReplaceDatabasesIfNeed()

        If m_invisibleMode Then
            InvisibleMode()
        Else
            VisibleMode(mImportFileName, strFileName)
        End If

    End Sub

    ''' <summary>
    ''' Called first in Application_Startup, so the EO components are licensed before any window or
    ''' engine object is created.
    ''' </summary>
    Private Sub AddLicenses()
        EO.WebBrowser.Runtime.AddLicense("YOUR_EO_WEBBROWSER_LICENSE_KEY")
        EO.Pdf.Runtime.AddLicense("YOUR_EO_PDF_LICENSE_KEY")
        EO.Wpf.Runtime.AddLicense("YOUR_EO_WPF_LICENSE_KEY")
    End Sub

    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs)
        RemoveHandler mainWnd.Loaded, AddressOf MainWindow_Loaded
        mainWnd.LoadAutoSavedGroup()
    End Sub

    ''' <summary>
    ''' Settings are read from the database only once for this App object, through the Static flag.
    ''' A MainWindow is created when there is an import file, a file name, a reopen request or
    ''' incognito mode. Otherwise the startup option window is shown and Nothing is returned.
    ''' Because the Or operators do not short-circuit, both name arguments must be non-Nothing. Any
    ''' first-run window is closed afterwards.
    ''' </summary>
    Public Function NewMainWindow(mImportFileName As String, Optional ByVal Left As Integer = -1, Optional ByVal Top As Integer = -1,
                      Optional ByVal Width As Integer = -1, Optional ByVal Height As Integer = -1,
                      Optional ByVal mFileName As String = "", Optional windowState As WindowState = System.Windows.WindowState.Normal, Optional bReopen As Boolean = False, Optional wnd As MainWindow = Nothing) As MainWindow
        Static bReadSettingsFromDatabase As Boolean

        If Not bReadSettingsFromDatabase Then
            modMain.ReadSettingsFromDatabase()
            bReadSettingsFromDatabase = True
            modMain.ChangeTooltipsSettings()
        End If
        mainWnd = Nothing

        If mImportFileName.Length > 0 Or mFileName.Length > 0 Or bReopen Or incognito Then
            mainWnd = New MainWindow(incognito, mImportFileName, mFileName)
            mainWnd.LoadDefault()
        Else
            m_startupWindow = New StartupOption()

            m_startupWindow.Show()
        End If

        If Not m_firstTimeStartingWindow Is Nothing Then
            m_firstTimeStartingWindow.Close()
        End If

        Return mainWnd
    End Function

    ''' <summary>
    ''' Empties and removes each cache subfolder whose name starts with "PR_". The name is taken by
    ''' cutting the cache path and its separator, so "...\CP\PR_x" becomes "PR_x". Directory.Delete
    ''' is not recursive, so a folder that still holds files makes it throw. The exception is
    ''' ignored, and the folder waits for a later start.
    ''' </summary>
    Private Sub CleanOldPrivateModeFiles()
        If System.IO.Directory.Exists(GlobalVariables.g_s_Folder_CachePath) Then
            Dim dirs As IEnumerable(Of String) = _
            System.IO.Directory.EnumerateDirectories(GlobalVariables.g_s_Folder_CachePath)
            For Each folder As String In dirs
                Dim strFolder = folder.Substring(GlobalVariables.g_s_Folder_CachePath.Length + 1)
                If strFolder.StartsWith("PR_") Then
                    DeleteDirectoryFiles(folder)
                    Try
                        System.IO.Directory.Delete(folder)
                    Catch ex As Exception

                    End Try

                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Stops the startup logic's threads first. Outside invisible mode it then disposes the timer,
    ''' deletes the numbered worker executables, silently skipping locked ones, and closes the
    ''' semaphore handle. Session history deletion follows, and the bookmarks bar state is saved
    ''' last.
    ''' </summary>
    Private Sub Current_Exit(sender As Object, e As System.Windows.ExitEventArgs)
        Instance.m_startupLogic.ShutDownThreads()

        If Not m_invisibleMode Then
            If Not m_AdsAndSponsoredGroupsLoadingTimer Is Nothing Then
                m_AdsAndSponsoredGroupsLoadingTimer.Dispose()
            End If

            Dim strDir As String = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
            strDir += "\GALNENEX2\GALNENEX\"

            Dim i As Integer = 0
            Do
                i += 1
                Dim strFileName As String = "dortelio_child_" + CStr(i) + ".exe"
                If File.Exists(strDir + strFileName) Then
                    Try
                        File.Delete(strDir + strFileName)
                    Catch ex As Exception

                    End Try
                End If

            Loop While i < 32

            Win32.CloseHandle(m_semaphore)

        End If

        ' Options' "record history and delete it at the end of the session": the history since the start goes.
        If GlobalVariables.g_bo_DeleteHistory_At_The_End Then
            Dim cleaner As New Options()
            cleaner.DeleteVisitedDomainsForInterval(GlobalVariables.g_dtmAppStartTime, Now)
            Dim deleted As Long = cleaner.DeleteVisualHistoryForInterval(GlobalVariables.g_dtmAppStartTime, Now)
            If GlobalVariables.g_bo_DisplayCleaningSummaryAtTheEnd Then MessageBox.Show("The history of this session was deleted: " & deleted & " visual history entries and the visited domains.", App.Name, MessageBoxButton.OK, MessageBoxImage.Information)
        End If

        SaveBookmarksBarVisibilityToDatabase()

    End Sub

    ''' <summary>
    ''' Matches only this exact English "file in use" message for the claimed worker executable,
    ''' using Like, whose * matches any text. That case gets specific advice as a
    ''' service-notification box. Every other exception shows its full text. Both branches end the
    ''' process with exit code 0.
    ''' </summary>
    Private Sub Current_DispatcherUnhandledException(sender As Object, e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs)
        If e.Exception.GetType.Name = "IOException" And
            e.Exception.Message Like "The process cannot access the file '*\" +
            m_WorkerProcessExecutable + "' because it is being used by another process." Then
            MessageBox.Show("The previous instance of GALNENEX Browser has not exited completely. " +
                            "Please close this message and wait few seconds before starting it again. " +
                            "If it doesn't help, manually end the process '" + IO.Path.GetFileName(m_WorkerProcessExecutable) +
                            "' using TaskManager.", "Error",
                            MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.ServiceNotification)
        Else
            MessageBox.Show(e.Exception.ToString(), Name, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If

        Environment.Exit(0)
    End Sub


    ''' <summary>
    ''' Removes itself on first use, so the auto-saved group is loaded once per window created by
    ''' ClearCacheAndCookies.
    ''' </summary>
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        RemoveHandler mainWnd.Loaded, AddressOf Window_Loaded
        mainWnd.LoadAutoSavedGroup()
    End Sub

    ''' <summary>
    ''' The existence of the CP folder is used as the sign that the browser was set up before.
    ''' </summary>
    Private Function CheckBrowserIsAlreadyInitialized(strAppData As String) As Boolean
        Return Directory.Exists(strAppData + "\GALNENEX\Dortelio\CP")
    End Function

    ''' <summary>
    ''' Uses updater.exe from the working directory, or downloads it when absent. Invisible mode
    ''' runs it without asking. Otherwise a Yes/No box decides. The flag is cleared in every case,
    ''' so the user is asked at most once per detected update.
    ''' </summary>
    Public Sub UpdateBrowserVersionIfNeed()
        If m_needToRunUpdater Then
            Dim strFileName As String = "updater.exe"
            Dim bReplace As Boolean = IO.File.Exists(strFileName)
            If Not bReplace Then
                bReplace = modMain.DownloadFile("http://downloads.example/files/Updater.exe.txt", strFileName)
            End If
            If bReplace Then
                Dim bRunUpdater As Boolean = False
                If m_invisibleMode Then
                    bRunUpdater = True
                Else
                    Dim customMsgBox As New CustomMessageBox
                    customMsgBox.m_message = "A new version of Dortelio is avalable for downloading." +
                    "Would you like to update it?"
                    customMsgBox.m_title = App.Name
                    customMsgBox.m_buttons = MessageBoxButton.YesNo
                    Dim res As MsgBoxResult = customMsgBox.ShowMessage()
                    If res = MsgBoxResult.Yes Then
                        bRunUpdater = True
                    End If
                End If

                If bRunUpdater Then
                    RunUpdater()
                End If
            End If
        End If
        m_needToRunUpdater = False
    End Sub

    ''' <summary>
    ''' The geometry values are taken before the engine is stopped and its cache cleaned up. bReopen
    ''' True makes NewMainWindow always build a MainWindow rather than the startup dialog. The
    ''' Loaded handler then restores the auto-saved group in the new window.
    ''' </summary>
    Public Function ClearCacheAndCookies(prevWnd As Window) As MainWindow
        Dim iLeft As Integer = prevWnd.Left
        Dim iTop As Integer = prevWnd.Top
        Dim iWidth As Integer = prevWnd.Width
        Dim iHeight As Integer = prevWnd.Height

        EO.WebEngine.Engine.Default.Stop(True)
        EO.WebEngine.Engine.CleanUpCacheFolders(CType(2, EO.WebEngine.CacheFolderCleanUpPolicy))

        NewMainWindow("", iLeft, iTop, iWidth, iHeight, "", prevWnd.WindowState, True, prevWnd)
        AddHandler mainWnd.Loaded, AddressOf Window_Loaded
        Return mainWnd
    End Function
End Class
