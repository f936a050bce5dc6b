' Stand-in for GaryPerkin.UserControls.Buttons.RoundButton (outside code that no registry serves):
' a plain Windows Forms button with the RecessDepth the forms set.
Namespace GaryPerkin.UserControls.Buttons
    Public Class RoundButton
        Inherits System.Windows.Forms.Button

        Public Property RecessDepth As Integer
    End Class
End Namespace
