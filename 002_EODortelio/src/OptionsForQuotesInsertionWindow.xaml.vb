' Edits the quote-insertion settings held in shared fields, so they outlive each instance of the
' window. Loading copies the flags into the checkboxes and recovers the slider position from the
' stored sound file name. Closing reads the checkboxes back and rebuilds that name from the
' slider. The slider selects a wav file in the program directory named after a volume step, and a
' value of zero hides the play controls.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Animation
Imports EO.WebBrowser
Imports EO.WebEngine

Partial Public Class OptionsForQuotesInsertionWindow
    Inherits Window

    ''' <summary>
    ''' Set True on load and on close, and False when Grid1 unloads.
    ''' </summary>
    Public m_boProceed As Boolean
    Public Shared g_bo_AskBeforeCopyingOfTheQuoteToFile As Boolean = False
    Public Shared g_bo_ShowFileNameAfterPasteToFile As Boolean = False
    Public Shared g_bo_chkDisplayFileWithQuotes As Boolean = True

    Public Shared g_s_Quotes_Feedback_FileName As String = ""

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub Window_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Closed
        ' Settings are written back only here, so closing the window by any route commits them.
        g_bo_AskBeforeCopyingOfTheQuoteToFile = chkAskBeforeCopyingOfTheQuoteToFile.IsChecked.Value
        g_bo_ShowFileNameAfterPasteToFile = chkShowFileNameAfterPasteToFile.IsChecked.Value
        g_bo_chkDisplayFileWithQuotes = chkDisplayFileWithQuotes.IsChecked.Value

        g_s_Quotes_Feedback_FileName = GetSoundFileName()
        m_boProceed = True
    End Sub

    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        m_boProceed = True

        ' The display checkbox always opens checked, whatever was stored on the previous close.
        g_bo_chkDisplayFileWithQuotes = True

        chkAskBeforeCopyingOfTheQuoteToFile.IsChecked = g_bo_AskBeforeCopyingOfTheQuoteToFile
        chkShowFileNameAfterPasteToFile.IsChecked = g_bo_ShowFileNameAfterPasteToFile
        chkDisplayFileWithQuotes.IsChecked = g_bo_chkDisplayFileWithQuotes

        If Not g_s_Quotes_Feedback_FileName = "" Then
            Dim s_Query As String
            ' Stripping the directory, extension and prefix recovers the volume. For example,
            ' ExeDir & "\There 60.wav" becomes "60" and sets the slider to 60, while anything
            ' non-numeric falls back to 80.
            s_Query = Replace(g_s_Quotes_Feedback_FileName, App.ExeDir, "")
            s_Query = Replace(s_Query, ".wav", "")
            s_Query = Replace(s_Query, "\There", "")
            s_Query = Trim(s_Query)
            If IsNumeric(s_Query) Then
                slSoundVolume.Value = CInt(s_Query)
            Else
                slSoundVolume.Value = 80
            End If
        Else
            slSoundVolume.Value = 80
        End If

    End Sub

    Private Sub OnClose() Handles cmdClose.Click
        Me.Close()
    End Sub
  
    Private Sub cmdPlay_Click(sender As Object, e As RoutedEventArgs) Handles cmdPlay.Click

        PlaySound(GetSoundFileName)

    End Sub

    Private Sub Grid1_Unloaded(sender As Object, e As RoutedEventArgs) Handles Grid1.Unloaded

        m_boProceed = False

    End Sub

    Private Sub slSoundVolume_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles slSoundVolume.ValueChanged

        If slSoundVolume.Value = 0 Then
            cmdPlay.Visibility = System.Windows.Visibility.Hidden
            ' The Nothing check lets this handler run while lblPlay has not yet been assigned.
            If Not lblPlay Is Nothing Then
                lblPlay.Visibility = Visibility.Hidden
            End If
        Else
            cmdPlay.Visibility = System.Windows.Visibility.Visible
            If Not lblPlay Is Nothing Then
                lblPlay.Visibility = Visibility.Visible
            End If
        End If

    End Sub
    
    Private Function GetSoundFileName() As String

        Dim i_Volume As Integer

        ' Rounds down to a step of 20. For example, 57 / 20 = 2.85 and Int gives 2, so the file is
        ' "There 40.wav"; a value of 0 gives "There 0.wav".
        i_Volume = (Int(slSoundVolume.Value / 20)) * 20

        GetSoundFileName = App.ExeDir & "\There " & CStr(i_Volume) & ".wav"

        ' Values between 0 and 20, such as 15, would round down to 0, so they use the 10 file
        ' instead.
        If (slSoundVolume.Value < 20) And (slSoundVolume.Value > 0) Then
            GetSoundFileName = App.ExeDir & "\There 10.wav"
        End If

    End Function

End Class
