' Popup subclass that adds no members of its own.
Imports System.Windows.Controls

Public Class CustomPopup
    Inherits Primitives.Popup


End Class
