Imports EO.WebBrowser.DOM
Public Class WForm


    'This class is here only to demonstrate that new forms can be created from normal code inserted as told in
    'the wiki 'Using the code-behind'.

    Dim f As frmWinForm

    Public Function Create() As frmWinForm
        ' Each call makes a new form, replacing the stored reference.
        f = New frmWinForm
        Return f
    End Function


End Class
