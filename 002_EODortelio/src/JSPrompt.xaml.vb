' Dialog that asks for a script prompt's answer: Message sets the label text and Value sets the
' input box. OK and Cancel set DialogResult, which tells the caller whether to use Value.
Imports EO.WebBrowser

Partial Public Class JSPrompt

    ''' <summary>
    ''' The event arguments are not stored or read here.
    ''' </summary>
    Public Sub New(ByVal e As JSDialogEventArgs)

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Property Message() As String
        Get
            Return Me.lblMsg.Text
        End Get
        Set(ByVal value As String)
            Me.lblMsg.Text = value
        End Set
    End Property

    Public Property Value() As String
        Get
            Return Me.txtPrompt.Text
        End Get
        Set(ByVal value As String)
            Me.txtPrompt.Text = value
        End Set
    End Property

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Me.DialogResult = True
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Me.DialogResult = False
    End Sub

End Class
