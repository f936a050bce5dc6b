' Loads the ads stored for one window number into the public m_dataTable as soon as an instance is
' built. Each ad is left-joined by domain to a table of icons, so an ad with no matching domain
' still appears, with null icon columns.
Imports System.Data.OleDb

Public Class clsAds

    Public m_dataTable As DataTable

    Private m_connectionString As String = g_con_string
    Private m_connection As New OleDbConnection(m_connectionString)

    Public Sub New(lngWindow As Integer)
        QueryDefault(lngWindow)
    End Sub

    Private Sub QueryDefault(lngWindow As Integer)
        ' The connection stays open only while the query runs and the table fills.
        m_connection.Open()
        Dim strQuery As String = "SELECT [ReservedWebsiteVisualIdentificator].[Icon], " & _
                                            "[Ads].[ID], " & _
                                            "[Ads].[Domain], " & _
                                            "[Ads].[Address], " & _
                                            "[Ads].[Description], " & _
                                            "[Ads].[Qty], " & _
                                            "[Ads].[LastAccessed], " & _
                                            "[ReservedWebsiteVisualIdentificator].[Domain] " & _
                                 "FROM ([Ads] LEFT OUTER JOIN [ReservedWebsiteVisualIdentificator] ON [Ads].[Domain] = [ReservedWebsiteVisualIdentificator].[Domain]) " & _
                                 "WHERE ([Ads].[Window] = ?) " & _
                                 "ORDER BY [Ads].[ID]"
        Dim comm As New OleDbCommand(strQuery, m_connection)
        ' OleDb binds "?" placeholders by position, not by name, so this single value fills the
        ' Window filter.
        comm.Parameters.AddWithValue("?", lngWindow)
        Dim adapter As New OleDbDataAdapter(comm)
        ' A fresh table is assigned on each query, so rows never pile up across calls.
        m_dataTable = New DataTable()
        adapter.Fill(m_dataTable)
        m_connection.Close()
    End Sub

End Class
