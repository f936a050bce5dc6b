Imports System.Net
Imports System.Reflection
Imports System.Text
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' 2.5 Page filtering: parental control blocks a page whose source holds a forbidden word;
' certificate permissions are remembered per site.
Public Class FilteringTests
    Implements IDisposable

    ''' <summary>
    ''' Serves the page text that each check reads, so a test decides what "the site" contains
    ''' without any network access beyond the loopback address.
    ''' </summary>
    Private ReadOnly m_listener As New HttpListener
    Private ReadOnly m_address As String
    Private m_page As String = ""

    Public Sub New()
        Dim port As Integer = 18000 + New Random().Next(1000)
        m_address = "http://127.0.0.1:" & port
        m_listener.Prefixes.Add(m_address & "/")
        m_listener.Start()
        Dim serve As New Thread(Sub()
                                    While m_listener.IsListening
                                        Try
                                            Dim context = m_listener.GetContext()
                                            ' Every request, whatever its path, gets the current
                                            ' value of m_page, so the last page set by Blocked is
                                            ' what the check sees.
                                            Dim bytes = Encoding.UTF8.GetBytes(m_page)
                                            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
                                            context.Response.Close()
                                        Catch ex As Exception When Not m_listener.IsListening
                                            Exit While
                                        End Try

                                    End While
                                End Sub)
        serve.IsBackground = True
        serve.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_listener.Close()
        ' These globals are shared by every test, so they are put back to off and no words; tests
        ' also run one at a time for the same reason.
        GlobalVariables.g_bo_ParentalControlEnabled = False
        GlobalVariables.g_s_BlockedWords = Nothing
    End Sub

    Private Function Blocked(page As String) As Boolean
        m_page = page
        ' The function is found by name through reflection, and both public and non-public static
        ' flags are given so it is found either way.
        Dim check = GetType(GlobalVariables).Assembly.GetType("EO.Dortelio.modMain").GetMethod("ParentalControl_byURL", BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public)
        Return CBool(check.Invoke(Nothing, {m_address}))
    End Function

    <Fact>
    Public Sub ParentalControlBlocksAPageWithAForbiddenWord()
        GlobalVariables.g_bo_ParentalControlEnabled = True
        ' The assertions expect the word match to ignore case, since "CASINO" in the page is
        ' caught by "casino".
        GlobalVariables.g_s_BlockedWords = {"", "casino"}
        Assert.True(Blocked("<html><body>Play at the CASINO now</body></html>"))
        Assert.False(Blocked("<html><body>A page about gardens</body></html>"))
    End Sub

    <Fact>
    Public Sub NothingIsBlockedWithoutWordsOrWithParentalControlOff()
        GlobalVariables.g_bo_ParentalControlEnabled = True
        GlobalVariables.g_s_BlockedWords = Nothing
        Assert.False(Blocked("<html><body>casino</body></html>"))
        GlobalVariables.g_bo_ParentalControlEnabled = False
        GlobalVariables.g_s_BlockedWords = {"casino"}
        Assert.False(Blocked("<html><body>casino</body></html>"))
    End Sub

    <Fact>
    Public Sub AllowingASiteEndsAskingForIt()
        ' A fresh GUID gives a site name no earlier run can have stored a permission for.
        Dim site = "bad-cert-" & Guid.NewGuid().ToString("N") & ".example"
        SSLCertificatesPermissions.AskPermissionEveryTime(site)
        Assert.True(SSLCertificatesPermissions.IsQuestionedUrl(site))
        Assert.False(SSLCertificatesPermissions.IsAllowedUrl(site))
        SSLCertificatesPermissions.AllowAccessToSite(site)
        Assert.False(SSLCertificatesPermissions.IsQuestionedUrl(site))
        Assert.True(SSLCertificatesPermissions.IsAllowedUrl(site))
    End Sub
End Class
