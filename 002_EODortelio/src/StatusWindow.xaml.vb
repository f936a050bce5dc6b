' WindowWrapper exposes a raw window handle as an IWin32Window for Windows Forms APIs.
' StatusWindow shows a status text, and Cancel hides it.
Imports System.Windows.Forms

Public Class WindowWrapper
  Implements System.Windows.Forms.IWin32Window

  Public Sub New(ByVal handle As IntPtr)
    _hwnd = handle
  End Sub

  Public ReadOnly Property Handle() As IntPtr Implements System.Windows.Forms.IWin32Window.Handle
    Get
      Return _hwnd
    End Get
  End Property

  Private _hwnd As IntPtr
End Class

Public Class StatusWindow
  Private m_DockContainer As EO.Wpf.DockContainer

  Public Sub SetDimensions()
    ' Owner must be set first. An 1200×800 owner gives a 600×400 window.
    Width = Owner.Width * 0.5
    Height = Owner.Height * 0.5
  End Sub
  Public Sub SetText(ByVal strStatusText As String)
    lblStatus.Content = strStatusText
  End Sub
  Private Sub StatusWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
  End Sub
  Private Sub cmdCancel_Click(sender As Object, e As RoutedEventArgs) Handles cmdCancel.Click
    Hide()
  End Sub
  Private Sub img_AnimationLoaded(sender As Object, e As RoutedEventArgs)
    ' CInt rounds the source size, so the image is shown at its source's whole-unit dimensions.
    Dim i_Width = CInt(img.Source.Width)
    Dim i_Height = CInt(img.Source.Height)

    img.Width = i_Width
    img.Height = i_Height
  End Sub
End Class
