' Records a visited page in the background. SaveVisitedSite.ap copies its arguments into fields
' and starts a lowest-priority thread, which cleans the address, filters it and stores a
' VisitedSite through DBHandler. VisitedSite is the record handed to the database layer, holding
' the address, title, zoom, visit time and domain. The thread reads the fields that ap set, so one
' instance serves one save at a time.
Imports System.Windows
Imports System.Threading
Imports System.Data.OleDb

Class SaveVisitedSite

    Private m_url As String
    Private m_title As String
    Private m_zoom As Double
    Private m_domain As String

    Sub ap(ByVal pUrl As String, ByVal pTitle As String, ByVal pZoom As Double, ByVal domain As String)
        m_url = pUrl
        m_title = pTitle
        m_zoom = pZoom
        m_domain = domain

        ' A new Thread is a foreground thread by default, so the process waits for a pending save
        ' before it exits.
        Dim tmpThread As New Thread(AddressOf SaveVisitedSiteBody)
        tmpThread.Priority = ThreadPriority.Lowest
        tmpThread.Start()
    End Sub

    Sub SaveVisitedSiteBody()

        m_url = common.CleanAddress(m_url)
        ' Blank pages and addresses that CleanAddress leaves empty are not recorded.
        If m_url.Length = 0 Or m_url = "about:blank" Then
            Exit Sub
        End If

        Dim tmpDB As New DBHandler
        Dim err As Exception = Nothing
        ' Addresses are capped at 250 characters: a 300-character URL keeps its first 250.
        If m_url.Length > 250 Then
            m_url = m_url.Substring(0, 250)
        End If

        ' Pages without a title are skipped, so err stays Nothing and no message appears.
        If m_title <> "" Then
            ' The index is passed as 0, and the visit time is taken on the worker thread when the
            ' save runs.
            tmpDB.SaveVisitedSite(New VisitedSite(0, m_url, m_title, m_zoom, DateTime.Now, m_domain), err)
        End If
        If err IsNot Nothing Then
            MessageBox.Show("Failed to save Visited Site", "Configuration", MessageBoxButton.OK, MessageBoxImage.Error)
        End If

    End Sub
End Class

Public Class VisitedSite
    Private mIdx As Long
    Private mUrl As String
    Private mTitle As String
    Private mZoomFactor As Double
    Private mScrollX As Int16
    Private mScrollY As Int16
    Private mVisitedDate As DateTime
    Private mDomain As String

    Public Property Idx() As Long
        Get
            Return mIdx
        End Get
        Set(ByVal value As Long)
            mIdx = value
        End Set
    End Property

    Public Property Url() As String
        Get
            Return mUrl
        End Get
        Set(ByVal value As String)
            mUrl = value
        End Set
    End Property

    Public Property Title() As String
        Get
            Return mTitle
        End Get
        Set(ByVal value As String)
            mTitle = value
        End Set
    End Property

    Public Property ZoomFactor() As Double
        Get
            Return mZoomFactor
        End Get
        Set(ByVal value As Double)
            mZoomFactor = value
        End Set
    End Property

    Public Property VisitedDate() As DateTime
        Get
            Return mVisitedDate
        End Get
        Set(ByVal value As DateTime)
            mVisitedDate = value
        End Set
    End Property

    Public Property Domain() As String
        Get
            Return mDomain
        End Get
        Set(ByVal value As String)
            mDomain = value
        End Set
    End Property

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Zoom is accepted as Decimal and widened into the Double field, like the SavedTab
    ''' constructor.
    ''' </summary>
    Public Sub New(ByVal pIdx As Long, ByVal pUrl As String, ByVal pTitle As String, ByVal pZoomFactor As Decimal, ByVal pVisitedDate As DateTime, ByVal domain As String)
        mIdx = pIdx
        mUrl = pUrl
        mTitle = pTitle
        mZoomFactor = pZoomFactor
        mVisitedDate = pVisitedDate
        mDomain = domain
    End Sub
End Class
