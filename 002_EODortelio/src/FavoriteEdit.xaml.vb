' Edits one stored favourite. SetID reads the row's address, description, added-on time and zoom
' into the form, and Show opens the form modally over its owner. Save writes the address,
' description and date back with an UPDATE. SetID must run before Show because ShowDialog blocks
' until the form closes. Save accepts the date only when it parses, then asks the owning
' FavoriteWindow to refresh its list.
Imports System.Data.OleDb
Imports System.Globalization
Imports System.Windows
Partial Public Class FavoriteEdit
    Private m_ID As Integer = -1
    Private m_tempDate As String = Nothing
    Private m_dateValue As Date

    Public Sub SetID(ByVal id As String)
        Dim aDB As New clsDB
        Dim strSQL As String
        Dim dt As DataTable
        Dim strFormat As String
        Dim strDate As Date
        strFormat = "yyyy-MMMM-dd HH:mm"

        ' The id string goes through CInt before being joined into the SQL, so non-numeric text
        ' throws here; m_ID is set even when no row matches, which leaves the fields blank.
        strSQL = "SELECT [Address], [Description], [AddedOn], [Zoom] FROM [Favorites] WHERE ([ID] = " & CInt(id) & ")"
        dt = aDB.GetDataTable(strSQL)
        m_ID = id
        If dt.Rows.Count > 0 Then
            txtAddress.Text = dt.Rows(0).Item("Address")
            txtDesc.Text = dt.Rows(0).Item("Description")
            Me.m_dateValue = CDate(dt.Rows(0).Item("AddedOn"))
            If Date.TryParseExact(m_dateValue, strFormat, Nothing, DateTimeStyles.None, strDate) Then
                txtCreatedOn.Text = strDate.ToString
            Else
                ' Shows a four-digit year, the full month name in the current culture, a two-digit
                ' day and 24-hour time.
                txtCreatedOn.Text = m_dateValue.ToString(strFormat)
            End If
            lblZoomValue.Content = dt.Rows(0).Item("Zoom")
            ' Kept so that an invalid date rejected on Save can be put back to the loaded text.
            m_tempDate = txtCreatedOn.Text
            UpdateUsedAvailable()
        End If
    End Sub
    Private Sub UpdateFavorites()
        ' AddedOn is written from the CreatedOn box, checked on Save, as invariant yyyy-MM-dd HH:mm
        ' whatever the user culture.
        Dim strDate As String = CDate(txtCreatedOn.Text).ToString("yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture)
        ' Single quotes are doubled so text with an apostrophe stays inside its SQL literal; Zoom
        ' is loaded for display only and is not written back.
        Dim strSQL As String = "UPDATE [Favorites] SET [Address] = '" & txtAddress.Text.Replace("'", "''") & "', [Description] = '" & txtDesc.Text.Replace("'", "''") & "', [AddedOn] = '" & strDate & "' WHERE [ID] = " & m_ID
        Dim aDB As New clsDB
        aDB.Update(strSQL)
    End Sub
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Public Sub Show(ByVal owner As Window)
        Me.Owner = owner
        Me.ShowDialog()
    End Sub
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnSave.Click
        Dim favWindow As FavoriteWindow
        ' IsDate guards the CDate call in UpdateFavorites, which throws on text that does not
        ' parse.
        If IsDate(txtCreatedOn.Text) Then
            UpdateFavorites()
            favWindow = TryCast(Owner, FavoriteWindow)
            favWindow.RefreshList()
            Me.Close()
        Else
            MessageBox.Show("Invalid input at CreatedOn is :" & txtCreatedOn.Text & " , Please retry!", EO.Dortelio.App.Name, MessageBoxButton.OK, MessageBoxImage.Warning)
            txtCreatedOn.Text = m_tempDate
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
    Private Sub UpdateUsedAvailable()
        txtUsed.Text = txtDesc.Text.Length
        ' Counts against a 255-character description limit: a 40-character description shows 40
        ' used and 215 available.
        txtAvailable.Text = 255 - txtDesc.Text.Length
    End Sub
    Private Sub txtDesc_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles txtDesc.KeyUp
        UpdateUsedAvailable()
    End Sub
End Class
