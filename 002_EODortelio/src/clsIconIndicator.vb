' Writes and reads site icons in ReservedWebsiteVisualIdentificator keyed by domain, keeping each
' image as Base64 text through ImageTools. Set Domain and Icon before calling Insert or Update;
' GetDomainIcon needs only Domain.
Imports System.Data.OleDb

Public Class clsIconIndicator
    Property Domain() As String
    Property Icon() As System.Drawing.Image
    Public Function Insert() As Integer
        Dim _db As New clsDB
        ' A blank Domain or a missing Icon returns 0 without opening a connection.
        If String.IsNullOrWhiteSpace(Domain) Then
            Return 0
        End If
        If IsNothing(Icon) = True Then
            Return 0
        End If

        Dim strSql As String = "INSERT INTO [ReservedWebsiteVisualIdentificator] ([Domain], [Icon]) VALUES (@Domain, @Icon)"
        ' The OrderedDictionary keeps @Domain ahead of @Icon, matching the placeholder order.
        Dim htPara As Collections.Specialized.OrderedDictionary = New Collections.Specialized.OrderedDictionary()
        htPara.Add("@Domain", Domain)
        htPara.Add("@Icon", ImageTools.ImageToBase64String(Icon))
        Dim result As Integer = _db.InsertWithHtPara(strSql, htPara)

        Return result
    End Function

    Public Function Update() As Integer
        Dim _db As New clsDB
        If String.IsNullOrWhiteSpace(Domain) Then
            Return 0
        End If
        If IsNothing(Icon) Then
            Return 0
        End If
        ' Only rows whose Domain equals the property exactly are changed; the changed-row count is
        ' returned, 0 when none.
        Dim strSql As String = "UPDATE [ReservedWebsiteVisualIdentificator] SET [Icon]='" & ImageTools.ImageToBase64String(Icon) & "' WHERE [Domain]='" & clsDB.EscapeText(Domain) & "'"
        Dim result As Integer = _db.Update(strSql)
        Return result
    End Function
    Public Function GetDomainIcon() As System.Windows.Media.Imaging.BitmapImage
        Dim iconImage As System.Windows.Media.Imaging.BitmapImage = Nothing
        If String.IsNullOrWhiteSpace(Domain) = False Then

            Dim _DB As New clsDB
            Dim strSql As String = "SELECT TOP 1 [Icon] FROM [ReservedWebsiteVisualIdentificator] WHERE [Domain] = '" & clsDB.EscapeText(Domain) & "';"
            Dim _table As DataTable = _DB.SelectByQuery(strSql)

            If _table.Rows.Count > 0 Then
                ' A hit also overwrites Icon with the decoded image; with no row or a blank
                ' Domain, Nothing is returned.
                Icon = ImageTools.Base64StringToImage(_table.Rows(0)("Icon"))
                iconImage = ImageTools.Base64StringToWPFImage(_table.Rows(0)("Icon"))
            End If
        End If
        GetDomainIcon = iconImage
    End Function

End Class
