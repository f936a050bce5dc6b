''' <summary>
''' Keeps the AnyName event's subscribers in the component's inherited Events list under the key
''' "AnyNameEvent", so adding, removing and raising all go through that one key.
''' </summary>
Public Class CustomEventComponent_Sample
    Inherits System.ComponentModel.Component

    Public Custom Event AnyName As System.EventHandler
        AddHandler(ByVal value As System.EventHandler)
            Me.Events.AddHandler("AnyNameEvent", value)
        End AddHandler
        RemoveHandler(ByVal value As System.EventHandler)
            Me.Events.RemoveHandler("AnyNameEvent", value)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As System.EventArgs)
            CType(Me.Events("AnyNameEvent"), System.EventHandler).Invoke(sender, e)
        End RaiseEvent
    End Event

    Protected Sub OnAnyName(ByVal e As EventArgs)
        ' A key that was never added yields Nothing, so calling OnAnyName with no subscribers does
        ' nothing.
        Dim handler As System.EventHandler = CType(Me.Events("AnyNameEvent"), System.EventHandler)
        If handler IsNot Nothing Then
            handler.Invoke(Me, e)
        End If
    End Sub

End Class
