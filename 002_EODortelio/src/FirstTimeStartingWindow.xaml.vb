Partial Public Class FirstTimeStartingWindow
    ''' <summary>
    ''' The first-start notice text is fixed in the XAML label.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
