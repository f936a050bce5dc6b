' Saves the window's group name, state, bounds and open tabs to a .galnenex file, and reads them
' back. ExportToFile asks for a path and writes a readable header that lists each tab's link. It
' then writes one GI element and one N element per tab. ImportFromFile parses the same file as
' XML, fills the shared SavedGroup from GI and appends one SavedTab per N element; callers then
' read the results through the two ImportedSaved properties. BrowserWindow must be set before
' exporting, and both dialogs start in the folder held in g_s_Folder_ExportAndImport.
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Xml
Imports System.Windows.Forms
Imports System.Globalization

''' <summary>
''' A .galnenex file is an HTML page that any browser can show, followed by GI and N elements.
''' ImportFromFile reads only those elements back.
''' </summary>
Public Class Configuration

    ''' <summary>
    ''' Reused across imports: each ImportFromFile overwrites its fields in place, so a reference
    ''' taken earlier sees the new values.
    ''' </summary>
    Private mSavedGroup As SavedGroup = New SavedGroup

    ''' <summary>
    ''' Every ImportFromFile on this instance appends to this list and nothing here clears it, so a
    ''' second import adds its tabs after the first and their Idx values continue from the current
    ''' count.
    ''' </summary>
    Private mSavedTabList As Collection(Of SavedTab) = New Collection(Of SavedTab)

    Public Property Name As String
    Public Property BrowserWindow As MainWindow

    Public Sub New()
        ' CreateDirectory does nothing when the folder already exists, so building many instances
        ' is harmless and the dialogs' initial folder is always present.
        System.IO.Directory.CreateDirectory(g_s_Folder_ExportAndImport)
    End Sub

    Public ReadOnly Property ImportedSavedGroup As SavedGroup
        Get
            Return mSavedGroup
        End Get
    End Property

    Public ReadOnly Property ImportedSavedTabList As Collection(Of SavedTab)
        Get
            Return mSavedTabList
        End Get
    End Property

    ''' <summary>
    ''' Returns True once a file was chosen and handed to the parsing overload, and False when the
    ''' dialog is cancelled; parse errors propagate as exceptions rather than producing False.
    ''' </summary>
    Public Function ImportFromFile() As Boolean
        Dim oDialog As OpenFileDialog = New OpenFileDialog

        With oDialog
            .Title = "Export Configuration to File"
            .Filter = "Dortelio export (*.galnenex)|*.galnenex|All files (*.*)|*.*"
            .InitialDirectory = g_s_Folder_ExportAndImport
            .DefaultExt = "galnenex"
        End With

        If oDialog.ShowDialog() = DialogResult.OK Then
            ImportFromFile(oDialog.FileName)

            Return True
        End If

        Return False
    End Function

    Public Sub ImportFromFile(ByVal pFileName As String)
        Dim xmlDoc As New XmlDocument
        ' With no resolver, loading does not fetch external resources such as a DTD referenced by
        ' the file.
        xmlDoc.XmlResolver = Nothing
        ' The whole file, header included, must be well-formed XML with html as its root, which is
        ' why the export writes paired br tags and escapes ampersands.
        xmlDoc.Load(pFileName)

        Dim xmlNode As XmlNode
        Dim childNode As XmlElement

        ' If GI or any of G and the MDI elements is missing, the lookup yields Nothing and reading
        ' InnerText then throws, so such a file is rejected.
        xmlNode = xmlDoc.SelectSingleNode("/html/GI")

        childNode = xmlNode("G")
        mSavedGroup.GroupName = childNode.InnerText

        childNode = xmlNode("MDIWS")
        mSavedGroup.WindowState = childNode.InnerText

        childNode = xmlNode("MDIT")
        ' The invariant culture matches the exported values, which CInt writes as plain integers
        ' such as 120 with no group or decimal separators.
        mSavedGroup.Top = Double.Parse(childNode.InnerText, CultureInfo.InvariantCulture)
        childNode = xmlNode("MDIL")
        mSavedGroup.Left = Double.Parse(childNode.InnerText, CultureInfo.InvariantCulture)
        childNode = xmlNode("MDIW")
        mSavedGroup.Width = Double.Parse(childNode.InnerText, CultureInfo.InvariantCulture)
        childNode = xmlNode("MDIH")
        mSavedGroup.Height = Double.Parse(childNode.InnerText, CultureInfo.InvariantCulture)

        Dim tmpTab As SavedTab

        For Each xmlNode In xmlDoc.SelectNodes("/html/N")

            tmpTab = New SavedTab
            ' Zero-based position in the list, e.g. the third N element of a first import gets 2.
            tmpTab.Idx = mSavedTabList.Count

            ' Children are matched by name, so their order does not matter; absent ones leave the
            ' SavedTab default, unknown nodes such as whitespace are ignored, and a repeated name
            ' keeps the last value.
            For Each tabNode As XmlNode In xmlNode.ChildNodes

                ' Each value is assigned from element text; any conversion to the property's type
                ' is Visual Basic's implicit one.
                If tabNode.Name = "Z" Then tmpTab.ZoomFactor = tabNode.InnerText
                If tabNode.Name = "A" Then tmpTab.Url = tabNode.InnerText

                If tabNode.Name = "SX" Then tmpTab.ScrollX = tabNode.InnerText
                If tabNode.Name = "SY" Then tmpTab.ScrollY = tabNode.InnerText
            Next

            mSavedTabList.Add(tmpTab)

        Next

    End Sub

    Public Sub ExportToFile()

        Dim oDialog As SaveFileDialog = New SaveFileDialog

        With oDialog
            .Title = "Export Configuration to File"
            .Filter = "Dortelio export (*.galnenex)|*.galnenex|All files (*.*)|*.*"
            .InitialDirectory = g_s_Folder_ExportAndImport
            .DefaultExt = "galnenex"
        End With

        Dim sw As StreamWriter

        If oDialog.ShowDialog() = DialogResult.OK Then

            sw = New StreamWriter(oDialog.FileName)

            sw.WriteLine("<html>")

            Dim tabs As Collection(Of SavedTab) = BrowserWindow.GetTabs

            Dim sLine = "<b>This .galnenex file contains information about the page: </b>"

            ' The wording depends on the count: one tab or none keeps the singular sentence, while
            ' three tabs give "following 3 pages".
            If tabs.Count > 1 Then sLine = "<b>This .galnenex file contains information about following " & tabs.Count & " pages: </b>"

            sw.WriteLine(sLine)
            sw.WriteLine(Space(4) & "<br></br>")

            For Each tab As SavedTab In tabs
                ' Ampersands become &amp; so the link stays well-formed XML; the A element below
                ' escapes the same way, and XmlDocument restores the single character on import.
                sLine = Space(4) & "<a href=" & Chr(34) & tab.Url.Replace("&", "&amp;") & Chr(34) & ">" & tab.Url.Replace("&", "&amp;") & "</a>" & Space(4) & "<br></br>"
                sw.WriteLine(sLine)
            Next

            sLine = "<b>To view all the above pages together, in individual windows and with correct formatting please use Dortelio. Click here to download it from "

            sLine = sLine & "<a href=" & Chr(34) & "http://www.download.example/ " & Chr(34) & ">download.example</a></b>"

            sw.WriteLine(Space(4) & sLine)
            sw.WriteLine(Space(4) & "<br></br>")
            sw.WriteLine(Space(4) & "<br></br>")

            sLine = "<i>The below code is intended for Dortelio.</i>"
            sw.WriteLine(Space(4) & sLine)

            sw.WriteLine(Space(4) & "<br></br>")
            sw.WriteLine()

            sw.WriteLine("<GI>")

            ' SecurityElement.Escape turns <, >, &, quotes and apostrophes into entities, so any
            ' group name reads back as plain text.
            sw.WriteLine(Space(4) & "<G>" & System.Security.SecurityElement.Escape(Name) & "</G>")

            ' WindowState has exactly these three values, so MDIWS is always written and the
            ' import always finds it.
            Select Case BrowserWindow.WindowState
                Case System.Windows.WindowState.Maximized
                    sw.WriteLine(Space(4) & "<MDIWS>Maximized</MDIWS>")
                Case System.Windows.WindowState.Normal
                    sw.WriteLine(Space(4) & "<MDIWS>Normal</MDIWS>")
                Case System.Windows.WindowState.Minimized
                    sw.WriteLine(Space(4) & "<MDIWS>Minimized</MDIWS>")
            End Select

            ' CInt rounds half to even, so a Top of 10.5 is written as 10 and 11.5 as 12; these
            ' rounded MDI values are the ones ImportFromFile parses.
            sw.WriteLine(Space(4) & "<MDIT>" & CInt(BrowserWindow.Top) & "</MDIT>")
            sw.WriteLine(Space(4) & "<MDIL>" & CInt(BrowserWindow.Left) & "</MDIL>")
            sw.WriteLine(Space(4) & "<MDIW>" & CInt(BrowserWindow.Width) & "</MDIW>")
            sw.WriteLine(Space(4) & "<MDIH>" & CInt(BrowserWindow.Height) & "</MDIH>")

            ' The Main values are written unrounded in the current culture; ImportFromFile does
            ' not read them.
            sw.WriteLine(Space(4) & "<MainT>" & BrowserWindow.Top & "</MainT>")
            sw.WriteLine(Space(4) & "<MainL>" & BrowserWindow.Left & "</MainL>")
            sw.WriteLine(Space(4) & "<MainW>" & BrowserWindow.Width & "</MainW>")
            sw.WriteLine(Space(4) & "<MainH>" & BrowserWindow.Height & "</MainH>")

            sw.WriteLine("</GI>")

            For Each tab As SavedTab In tabs
                sw.WriteLine("<N>")

                sw.WriteLine(Space(4) & "<Z>" & tab.ZoomFactor & "</Z>")
                sw.WriteLine(Space(4) & "<A>" & tab.Url.Replace("&", "&amp;") & "</A>")

                sw.WriteLine(Space(4) & "<SX>" & CInt(tab.ScrollX) & "</SX>")
                sw.WriteLine(Space(4) & "<SY>" & CInt(tab.ScrollY) & "</SY>")
                sw.WriteLine("</N>")
            Next

            sw.WriteLine("</html>")

            sw.Flush()
            sw.Close()

            MessageBox.Show(Path.GetFileName(oDialog.FileName) + " has been exported.", App.Name, MessageBoxButtons.OK, MessageBoxIcon.Information)

            ' Remembered so the next open or save dialog starts in the folder just used.
            g_s_Folder_ExportAndImport = System.IO.Path.GetDirectoryName(oDialog.FileName)
        End If
    End Sub
End Class
