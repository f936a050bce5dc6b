''' <summary>
''' Keeps two lazily created, process-wide URL lists: sites already allowed and sites to ask about
''' each time. Lookups are exact string matches. AllowAccessToSite moves a URL out of the ask list
''' into the allowed list. AskPermissionEveryTime skips duplicates, but AllowAccessToSite adds
''' unconditionally, so repeated calls store the URL again.
''' </summary>
Public Class SSLCertificatesPermissions
  Private m_listAllowedUrls As List(Of String) = New List(Of String)()
  Private m_listAskPermissions As List(Of String) = New List(Of String)()
  Private Shared m_instance As SSLCertificatesPermissions = Nothing

  Public Shared Function IsAllowedUrl(url As String) As Boolean
    Return Instance().m_listAllowedUrls.Contains(url)
  End Function

  Public Shared Function IsQuestionedUrl(url As String) As Boolean
    Return Instance().m_listAskPermissions.Contains(url)
  End Function

  Public Shared Sub AllowAccessToSite(url As String)
    If Instance().m_listAskPermissions.Contains(url) Then
      Instance().m_listAskPermissions.Remove(url)
    End If

    Instance().m_listAllowedUrls.Add(url)
  End Sub

  Public Shared Sub AskPermissionEveryTime(url As String)
    If Not Instance().m_listAskPermissions.Contains(url) Then
      Instance().m_listAskPermissions.Add(url)
    End If
  End Sub

  Private Shared Function Instance() As SSLCertificatesPermissions
    If m_instance Is Nothing Then
      m_instance = New SSLCertificatesPermissions()
    End If

    Return m_instance
  End Function
End Class
