' Offers saved-value autocompletion for text inputs in an embedded browser page, backed by the
' SavedFields table of an OLE DB database. AttachEventsToControls injects script whose handlers
' call back through JSExtInvoke, and WebView_JSExtInvoke routes these to handlers that record the
' active field in m_activeElement and open, move through or close the main window's
' PopUpInputFields popup and its ListInputFields list. ShowMenu builds that list as up to five
' prefix-matched values, a separator when values exist, then three fixed commands. OnEnterKey and
' OnDeleteKey tell what a selected row means by its distance from the end of the list. When a page
' unloads, the non-empty text values are captured into m_ctrlsValues and Save inserts them or
' updates their rows, counting repeats and stamping the time.
Imports System.Data.OleDb
Imports EO.WebBrowser
Imports EO.WebBrowser.DOM

Public Class InputFields
    ''' <summary>
    ''' Field the popup currently serves; the same instance is reused and overwritten by the focus,
    ''' click, input and keydown callbacks, and blur blanks only its id.
    ''' </summary>
    Private m_activeElement As InputField = New InputField
    ''' <summary>
    ''' Buffer for suggestion texts read by ShowMenu; declared with upper bound 5, so it has six
    ''' slots, of which ShowMenu fills at most five.
    ''' </summary>
    Private m_itemsValues(5) As String
    ''' <summary>
    ''' Number of slots of m_itemsValues filled by the last ShowMenu call.
    ''' </summary>
    Private m_itemsCount As Integer = 0
    ''' <summary>
    ''' Fields captured when the page unloads, as InputField objects with id, name and value; Save
    ''' consumes and then clears it.
    ''' </summary>
    Private m_ctrlsValues As ArrayList
    Private m_saved As Boolean = False

    Private m_currentURL As String = ""
    Private m_menu As System.Windows.Controls.ContextMenu = New System.Windows.Controls.ContextMenu

    Private m_parentWindow As MainWindow = Nothing
    Private m_webControl As WebControlEx = Nothing
    ''' <summary>
    ''' Separator between values in the strings returned by the injected reader scripts; it must
    ''' match the literal written into ScriptGetInputCtrlsNames and ScriptGetInputCtrlsValues.
    ''' </summary>
    Const specialString As String = "#$%"

    ''' <summary>
    ''' Keeps the browser control for its Domain and the main window for its popup, and subscribes
    ''' to the view's JSExtInvoke so the injected script handlers reach this object.
    ''' </summary>
    Public Sub New(ByVal webCtrl As WebControlEx, ByVal webView As WebView, ByRef _
                parentWindow As MainWindow)
        m_webControl = webCtrl
        m_parentWindow = parentWindow
        AddHandler webView.JSExtInvoke, AddressOf WebView_JSExtInvoke
    End Sub

    ''' <summary>
    ''' Routes each callback by the function name the injected script passes to extInvoke; unknown
    ''' names are ignored, and the mouseup callback goes to the click handler.
    ''' </summary>
    Private Sub WebView_JSExtInvoke(ByVal sender As Object, ByVal e As JSExtInvokeArgs)
        If e.FunctionName = "inputFields_onbeforeunload" Then
            EventInputFields_onbeforeunload(CType(sender, WebView))
        ElseIf e.FunctionName = "inputFields_onblur" Then
            EventInputFields_onblur()
        ElseIf e.FunctionName = "inputFields_onfocus" Then
            EventInputFields_onfocus(e)
        ElseIf e.FunctionName = "inputFields_oninput" Then
            EventInputFields_oninput(e)
        ElseIf e.FunctionName = "inputFields_onkeydown" Then
            EventInputFields_onkeydown(e, CType(sender, WebView))
        ElseIf e.FunctionName = "inputFields_onmouseup" Then
            EventInputFields_onclick(e)
        End If
    End Sub

    ''' <summary>
    ''' Fills m_activeElement from callback arguments ordered [id, value, left, bottom] and opens
    ''' the suggestions, but only when the main window is the foreground window, so focus changes
    ''' while the application is in the background open nothing.
    ''' </summary>
    Private Sub ActivateControl(ByVal e As JSExtInvokeArgs)
        Dim winIsActive As Boolean = False
        Dim activeHwnd As IntPtr = (New System.Windows.Interop.WindowInteropHelper(m_parentWindow)).Handle
        Dim foregroundbHwnd As IntPtr = Win32.GetForegroundWindow()
        If activeHwnd = foregroundbHwnd Then winIsActive = True

        If winIsActive Then
            Debug.Print("ActivateControl (" & e.Arguments(0).ToString & ")")
            m_activeElement.value = e.Arguments(1)
            m_activeElement.id = e.Arguments(0)
            m_activeElement.m_left = e.Arguments(2)
            m_activeElement.m_bottom = e.Arguments(3)

            ' The flag is set after the popup opens so the mouseup that follows the focus of the
            ' same click does not close it again; EventInputFields_onclick clears it.
            ShowMenu()
            m_activeElement.m_justActivated = True
        End If
    End Sub

    ''' <summary>
    ''' Injects handlers into every input whose type is text and whose autocomplete is not off; the
    ''' script is queued, so the handlers exist only after the view runs it, and inputs added to the
    ''' page later get none.
    ''' </summary>
    Public Sub AttachEventsToControls(ByVal webView As WebView)

        If webView Is Nothing Then Exit Sub

        Dim script As String = "var inputs = document.getElementsByTagName('input');" + vbCrLf
        script += "for (var i=0; i<inputs.length; i++)" + vbCrLf
        script += "{" + vbCrLf
        script += "     if (inputs[i].type.toString() =="""+"text"+""" && inputs[i].autocomplete != ""off"" )" + vbCrLf
        script += "     {" + vbCrLf
        script += "         inputs[i].oninput = function(){" + vbCrLf
        script += "         var rect = this.getBoundingClientRect();" + vbCrLf
        script += "         eoWebBrowser.extInvoke(""inputFields_oninput"", " + vbCrLf
        script += "         [this.id, this.value, rect.left, rect.top, rect.right, rect.bottom]);" + vbCrLf
        script += "         };" + vbCrLf
        ' Only key codes 46 (Delete), 40 (Down), 38 (Up) and 13 (Enter) are forwarded; every other
        ' key stays in the page.
        script += "         inputs[i].onkeydown = function(){"
        script += "         if ( event.keyCode == 46 || event.keyCode == 40 || event.keyCode == 38 || event.keyCode == 13)  " + vbCrLf
        script += "             eoWebBrowser.extInvoke(""inputFields_onkeydown"", " + vbCrLf
        script += "             [this.id, event.keyCode]);" + vbCrLf
        script += "         };" + vbCrLf
        script += "         inputs[i].onmouseup = function(){"
        script += "             var rect = this.getBoundingClientRect();" + vbCrLf
        script += "             eoWebBrowser.extInvoke(""inputFields_onmouseup"", " + vbCrLf
        script += "             [this.id, this.value,rect.left, rect.bottom]);" + vbCrLf
        script += "         };" + vbCrLf
        script += "         inputs[i].onfocus = function(){"
        script += "         var rect = this.getBoundingClientRect();" + vbCrLf
        script += "             eoWebBrowser.extInvoke(""inputFields_onfocus"", " + vbCrLf
        script += "             [this.id, this.value,rect.left, rect.bottom]);" + vbCrLf
        script += "         };" + vbCrLf
        script += "         inputs[i].onblur = function(){"
        script += "         var rect = this.getBoundingClientRect();" + vbCrLf
        script += "             eoWebBrowser.extInvoke(""inputFields_onblur"", " + vbCrLf
        script += "             [this.id, this.value,rect.left, rect.bottom]);" + vbCrLf
        script += "         };" + vbCrLf
        script += "     }  " + vbCrLf
        script += "}"
        ' A single unload handler for the window triggers the capture and saving of the field
        ' values.
        script += "window.onbeforeunload = function(){"
        script += "   eoWebBrowser.extInvoke(""inputFields_onbeforeunload"",[]);"
        script += "}"
        webView.QueueScriptCall(script)

    End Sub

    ''' <summary>
    ''' Acts as Enter on the current list selection.
    ''' </summary>
    Public Sub Click(ByVal webView As WebView)
        OnEnterKey(webView)
    End Sub

    ''' <summary>
    ''' Blanks every input element, not only text ones, through a queued script.
    ''' </summary>
    Private Sub ClearAllInputFields(ByVal webView As WebView)
        Dim script As String = "var inputs = document.getElementsByTagName('input');" + vbCrLf
        script += "for (var i=0; i<inputs.length; i++)" + vbCrLf
        script += "{" + vbCrLf
        script += "   inputs[i].value = """";"
        script += "}"
        webView.QueueScriptCall(script)
    End Sub

    ''' <summary>
    ''' Reads the values while the page still exists, then saves them; the capture must come first
    ''' because Save works only on m_ctrlsValues.
    ''' </summary>
    Private Sub EventInputFields_onbeforeunload(ByVal webView As WebView)
        m_ctrlsValues = GetEditCtrlsCurrentValues(webView)

        Save()
    End Sub

    ''' <summary>
    ''' Runs when a text field loses focus: the popup closes and the active field's id is blanked,
    ''' while its value and position stay as they were.
    ''' </summary>
    Private Sub EventInputFields_onblur()
        Debug.Print("onblur")
        HideMenu()
        m_activeElement.id = ""
    End Sub

    ''' <summary>
    ''' A mouseup toggles the popup: when it is closed the field is activated, and when it is open
    ''' it is closed unless the same click has just opened it through focus. Example: clicking an
    ''' unfocused field fires focus (popup opens, flag set), then mouseup (flag seen, popup stays,
    ''' flag cleared); a second click closes it.
    ''' </summary>
    Private Sub EventInputFields_onclick(ByVal e As JSExtInvokeArgs)
        Debug.Print("onclick")

        If IsMenuOpened() Then
            If Not m_activeElement.m_justActivated Then
                HideMenu()
            End If
        Else
            ActivateControl(e)
        End If
        m_activeElement.m_justActivated = False
    End Sub

    Private Sub EventInputFields_onfocus(ByVal e As JSExtInvokeArgs)
        Debug.Print("onfocus")
        ActivateControl(e)
    End Sub

    ''' <summary>
    ''' Arguments arrive as [id, value, left, top, right, bottom], so index 5 is the bottom edge
    ''' used to place the popup; an emptied field closes the popup rather than querying with a bare
    ''' % pattern.
    ''' </summary>
    Private Sub EventInputFields_oninput(ByVal e As JSExtInvokeArgs)
        m_activeElement.id = e.Arguments(0)
        m_activeElement.value = e.Arguments(1)

        If m_activeElement.value = "" Then
            m_parentWindow.PopUpInputFields.IsOpen = False
            Exit Sub
        End If

        m_activeElement.m_left = e.Arguments(2)
        m_activeElement.m_top = e.Arguments(3)
        m_activeElement.m_bottom = e.Arguments(5)

        ShowMenu()
    End Sub

    ''' <summary>
    ''' Arguments are [id, keyCode]. While the popup is open the four forwarded keys drive the list;
    ''' while it is closed only Down has an effect, and it opens the suggestions.
    ''' </summary>
    Private Sub EventInputFields_onkeydown(ByVal e As JSExtInvokeArgs, ByVal webView As WebView)
        Dim keyId As Integer

        m_activeElement.id = e.Arguments(0)
        keyId = e.Arguments(1)

        If (m_parentWindow.PopUpInputFields.IsOpen) Then
            If keyId = 46 Then
                OnDeleteKey(m_activeElement.id)
            ElseIf keyId = 40 Then
                OnDownKey()
            ElseIf keyId = 38 Then
                OnUpKey()
            ElseIf keyId = 13 Then
                OnEnterKey(webView)
            End If
        Else
            If keyId = 40 Then OnDownKey()
        End If
    End Sub

    ''' <summary>
    ''' Writes a value into each text input key returned by GetEditCtrlsNames, taking each value
    ''' from getCustomValue over one connection shared by all lookups. The assignments go out as one
    ''' queued script, and the connection closes afterwards. A field with no saved row is set to an
    ''' empty value, since both lookup delegates return an empty string in that case.
    ''' </summary>
    Private Sub FillFieldsWithSavedValues(ByVal webView As WebView, ByVal getCustomValue As GetCustomValue)
        If Not webView.CanEvalScript Then Exit Sub

        Dim domWindow As Window = webView.GetDOMWindow()
        If domWindow Is Nothing Then
            Exit Sub
        End If
        If (domWindow.document Is Nothing) Then
            System.Windows.MessageBox.Show("domWindow.document is null", App.Name, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
            Exit Sub
        End If

        ' Each entry is the input's id, or its name when the id is empty, and is the key the
        ' delegate looks up.
        Dim arrCtrlsNames As ArrayList = InputFields.GetEditCtrlsNames(webView)
        Dim connection As OleDbConnection = New OleDbConnection(GlobalVariables.g_con_string)
        connection.Open()

        Dim script As String = ""
        For Each ctrlName As String In arrCtrlsNames
            Dim sSelectedValue As String
            Dim ctrl As InputField = New InputField
            ctrl.id = ctrlName
            sSelectedValue = getCustomValue(domWindow, connection, ctrl)
            If ctrlName <> "" Then
                ' Keys and values are escaped to fit the single-quoted literals of the generated
                ' script.
                script += "document.getElementById('" + EscapeScriptString(ctrlName) + "').value = '" + EscapeScriptString(sSelectedValue) + "';" + vbCrLf
            End If
        Next
        webView.QueueScriptCall(script)
        connection.Close()
    End Sub

    ''' <summary>
    ''' Escapes text for a JavaScript string literal in either quote style. Backslashes are doubled
    ''' first so the backslashes added for quotes and line breaks are not doubled again; for example
    ''' a'b becomes a\'b. Nothing yields an empty string.
    ''' </summary>
    Private Shared Function EscapeScriptString(ByVal s As String) As String
        If s Is Nothing Then Return ""
        Return s.Replace("\", "\\").Replace("'", "\'").Replace("""", "\""").Replace(vbCr, "\r").Replace(vbLf, "\n")
    End Function

    ''' <summary>
    ''' Reads one value from the front of s and advances s past it: a leading marker is dropped,
    ''' then the text up to the next marker is returned and s keeps that marker. When another marker
    ''' follows at once, the value is empty and s is left at that marker; when no marker remains,
    ''' the rest is returned and s becomes empty.
    ''' </summary>
    Private Shared Function ReadParamFromString(ByRef s As String) As String
        Dim res As String = ""
        Dim space As String = specialString
        Dim pos As Integer = 0

        If s.StartsWith(space) Then s = s.Substring(space.Length)

        If s.StartsWith(space) Then
        ElseIf s.Contains(space) Then
            pos = s.IndexOf(space)
            res = s.Substring(0, pos)
            s = s.Substring(pos)
        Else
            res = s
            s = ""
        End If

        Return res
    End Function

    ''' <summary>
    ''' Evaluates ScriptGetInputCtrlsNames synchronously and turns its id/name pairs into one key
    ''' per text input: the id, or the name when the id is empty. Example: #$%a#$%n1#$%#$%n2 gives a
    ''' first, then the second pair's empty id falls back to its name, giving [a, n2]. An unready
    ''' view or a null result gives an empty list.
    ''' </summary>
    Public Shared Function GetEditCtrlsNames(ByVal webView As WebView) As ArrayList
        Dim res As New ArrayList

        If Not IsNothing(webView) Then
            If (webView.IsReady And webView.CanEvalScript) Then
                Dim val As Object = webView.EvalScript(InputFields.ScriptGetInputCtrlsNames())

                If (Not val Is Nothing) Then
                    Dim s As String = val.ToString()
                    ' Each pass consumes exactly one pair, so the loop ends once the remaining
                    ' text no longer starts with the marker, including when it is empty.
                    While (s.StartsWith(specialString))
                        Dim bFound As Boolean = False

                        Dim sValueParam As String = ReadParamFromString(s)
                        Dim sNameParam As String = ReadParamFromString(s)

                        If sValueParam = "" Then sValueParam = sNameParam
                        res.Add(sValueParam)

                        bFound = True
                    End While
                End If
            End If
        End If
        Return res
    End Function

    ''' <summary>
    ''' Follows the same pattern as GetEditCtrlsNames but reads triples of id, name and value; the
    ''' script skips text inputs with an empty value, so each returned InputField has a non-empty
    ''' value.
    ''' </summary>
    Public Shared Function GetEditCtrlsCurrentValues(ByVal webView As WebView) As ArrayList
        Dim res As New ArrayList

        If Not IsNothing(webView) Then
            If (webView.IsReady And webView.CanEvalScript) Then
                Dim val As Object = webView.EvalScript(InputFields.ScriptGetInputCtrlsValues())

                If (Not val Is Nothing) Then
                    Dim s As String = val.ToString()
                    While (s.StartsWith(specialString))
                        Dim sIDParam As String = ReadParamFromString(s)
                        Dim sNameParam As String = ReadParamFromString(s)
                        Dim sValueParam As String = ReadParamFromString(s)

                        res.Add(New InputField(sIDParam, sNameParam, sValueParam))
                    End While
                End If
            End If
        End If
        Return res
    End Function

    ''' <summary>
    ''' Returns the text of the newest row for this domain and field key (Dat descending), or an
    ''' empty string when there is none; its signature matches GetCustomValue so
    ''' FillFieldsWithSavedValues can call it. Column index 3 is read as the text.
    ''' </summary>
    Private Function GetLastSavedValue(ByVal domWindow As Window, ByVal connection As OleDbConnection, ByVal elem As InputField) As String
        Dim sRes As String = ""

        Dim strSQL As String = "select * from SavedFields where [Domain]=?" +
                               " and FieldName=?" +
                               " ORDER BY [Dat] Desc;"

        Dim mycommand As New OleDbCommand(strSQL, connection)
        mycommand.Parameters.AddWithValue("@Domain", Trim(m_webControl.Domain))
        mycommand.Parameters.AddWithValue("@FieldName", elem.FieldKey())
        Dim reader As OleDbDataReader = mycommand.ExecuteReader
        If reader.HasRows Then
            If reader.Read() Then
                sRes = reader.GetString(3)
            End If
        End If
        reader.Close()

        Return sRes
    End Function

    ''' <summary>
    ''' Like GetLastSavedValue, but takes the first row by Qty descending, so the value saved most
    ''' often wins.
    ''' </summary>
    Private Function GetMostFrequentSavedValue(ByVal domWindow As Window, ByVal connection As OleDbConnection, ByVal elem As InputField) As String
        Dim sRes As String = ""

        Dim strSQL As String = "select * from SavedFields where [Domain]=?" +
                               " and FieldName=?" +
                               " ORDER BY [Qty] Desc;"

        Dim mycommand As New OleDbCommand(strSQL, connection)
        mycommand.Parameters.AddWithValue("@Domain", Trim(m_webControl.Domain))
        mycommand.Parameters.AddWithValue("@FieldName", elem.FieldKey())
        Dim reader As OleDbDataReader = mycommand.ExecuteReader
        If reader.HasRows Then
            If reader.Read() Then
                sRes = reader.GetString(3)
            End If
        End If
        reader.Close()

        Return sRes
    End Function

    Public Shared Sub GetParamsFromRequest(ByVal url As String)
        Dim strSearchFor As String = ".php"

        If Not url.Contains(strSearchFor) Then Exit Sub

        Dim i As Integer = -1
        For j As Integer = 0 To url.Length - strSearchFor.Length - 1
            If url.Substring(j, strSearchFor.Length) = strSearchFor Then
                i = j
                Exit For
            End If
        Next
        Dim sParams As String = ""


        If i = -1 Then Exit Sub

        i = i + strSearchFor.Length + 1
        While (i < url.Length)
            Dim j As Integer
            Dim sParamName As String
            Dim paramValue As String

            'param name
            j = i
            While (j < url.Length) And url.Chars(j) <> "="
                j = j + 1
            End While

            sParamName = ""
            If j < url.Length Then
                sParamName = url.Substring(i, j - i)
            End If

            'param value
            i = j + 1
            While (j < url.Length)
                If url.Chars(j) = "&" Then
                    Exit While
                End If
                j = j + 1
            End While

            paramValue = ""
            If i <= j Then
                paramValue = url.Substring(i, j - i)
            End If

            sParams = sParams + sParamName + "=" + paramValue + ";"

            If j < url.Length Then j = j + 1
            i = j
        End While

    End Sub

    Private Shared Function GetPropertyValue(ByVal elem As DOM.Element, ByVal props() As String, ByVal propName As String) As String
        Dim sRes As String = ""
        If Not props Is Nothing Then
            If props.Contains(propName) Then
                sRes = CStr(elem(propName))
            End If
        End If
        Return sRes
    End Function

    Private Function IsMenuOpened() As Boolean
        Return m_parentWindow.PopUpInputFields.IsOpen
    End Function

    Private Sub HideMenu()
        m_parentWindow.PopUpInputFields.IsOpen = False
    End Sub

    ''' <summary>
    ''' Deletes the selected suggestion from both the database and the list. Only rows before count
    ''' - 4 are values, because the last four rows are the separator and the three commands.
    ''' Example: with 5 values count is 9, so indices 0 to 4 qualify.
    ''' </summary>
    Private Sub OnDeleteKey(ByVal fieldName As String)
        Dim i As Integer

        i = m_parentWindow.ListInputFields.SelectedIndex
        If i <> -1 And i < m_parentWindow.ListInputFields.Items.Count - 4 Then
            RemoveInputFieldValue(fieldName, CStr(m_parentWindow.ListInputFields.SelectedItem))
            m_parentWindow.ListInputFields.Items.RemoveAt(m_parentWindow.ListInputFields.SelectedIndex)
        End If

    End Sub

    ''' <summary>
    ''' With the popup open, moves the selection down and stops at the last row. With it closed,
    ''' opens the suggestions and, if they opened, puts the mouse cursor 10 pixels right of and
    ''' below the popup's offset, converted from window to screen coordinates.
    ''' </summary>
    Private Sub OnDownKey()
        If m_parentWindow.PopUpInputFields.IsOpen Then
            If m_parentWindow.ListInputFields.SelectedIndex < m_parentWindow.ListInputFields.Items.Count() - 1 Then
                m_parentWindow.ListInputFields.SelectedIndex = m_parentWindow.ListInputFields.SelectedIndex + 1
            End If
        Else
            ShowMenu()
            If IsMenuOpened() Then
                Dim screenPoint As System.Windows.Point = m_parentWindow.PointToScreen( _
                    New System.Windows.Point(m_parentWindow.PopUpInputFields.HorizontalOffset + 10, _
                                             m_parentWindow.PopUpInputFields.VerticalOffset + 10))
                Win32.SetCursorPos(CInt(screenPoint.X), CInt(screenPoint.Y))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Acts on the selected row according to its position from the end. With 2 values count is 6:
    ''' indices 0 and 1 type the value into the focused element, 2 is the separator and only closes
    ''' the popup, 3 fills from the latest values, 4 fills from the most frequent values and 5
    ''' clears all fields. With no selection nothing happens; otherwise the popup closes.
    ''' </summary>
    Private Sub OnEnterKey(ByVal webView As WebView)
        Dim i As Integer

        i = m_parentWindow.ListInputFields.SelectedIndex

        If i = -1 Then Exit Sub

        Dim count As Integer = m_parentWindow.ListInputFields.Items.Count
        Dim choosingWord As Boolean = False

        ' The count > 3 guard keeps the value test off a list that holds only the three commands.
        If count > 3 Then
            If i < count - 4 Then
                UseWord(m_parentWindow.ListInputFields.SelectedItem.ToString(), webView)
                choosingWord = True
            End If
        End If

        If Not choosingWord Then
            If i = count - 3 Then FillFieldsWithSavedValues(webView, AddressOf GetLastSavedValue) Else If _
            i = count - 2 Then FillFieldsWithSavedValues(webView, AddressOf GetMostFrequentSavedValue) Else If _
            i = count - 1 Then ClearAllInputFields(webView)
        End If
        m_parentWindow.PopUpInputFields.IsOpen = False
    End Sub

    ''' <summary>
    ''' Pressing Up on the first row, or with nothing selected, closes the popup instead of moving.
    ''' </summary>
    Private Sub OnUpKey()
        If m_parentWindow.ListInputFields.SelectedIndex > 0 Then
            m_parentWindow.ListInputFields.SelectedIndex = m_parentWindow.ListInputFields.SelectedIndex - 1
        Else
            m_parentWindow.PopUpInputFields.IsOpen = False
        End If
    End Sub

    ''' <summary>
    ''' Removes the saved values of every domain.
    ''' </summary>
    Public Shared Sub RemoveFieldsFromDatabase()
        Dim db As New Database()
        db.ActionQuery("DELETE * FROM SavedFields;")
    End Sub

    Private Sub SetEditControlText(ByVal editId As String, ByVal value As String, ByVal webView As WebView)
        Dim script As String = "var x = document.getElementById('" + EscapeScriptString(editId) + "');" + vbCrLf
        script += "x.value = """ + EscapeScriptString(value) + """;" + vbCrLf
        webView.QueueScriptCall(script)
    End Sub

    Public Shared Function ScriptGetInputCtrlsNames() As String
        Dim script As String = "function f()" + vbCrLf
        script += "{" + vbCrLf
        script += " var arr = """";" + vbCrLf
        script += " var count = 0;"
        script += " var inputs = document.getElementsByTagName('input');" + vbCrLf
        script += " for (i=0; i<inputs.length; i++)" + vbCrLf
        script += " {" + vbCrLf
        script += "     if (inputs[i].type.toString() ==""" + "text" + """)" + vbCrLf
        script += "     {" + vbCrLf
        script += "             arr += ""#$%"" + inputs[i].id.toString();" + vbCrLf
        script += "             arr += ""#$%"" + inputs[i].name;" + vbCrLf
        script += "     }" + vbCrLf
        script += " }" + vbCrLf
        script += " return arr;" + vbCrLf
        script += "}" + vbCrLf
        script += "f();" + vbCrLf

        Return script
    End Function


    Public Delegate Function GetCustomValue(ByVal domWindow As Window, ByVal connection As OleDbConnection, ByVal elem As InputField) As String


    Public Shared Function ScriptGetInputCtrlsValues() As String
        Dim script As String = "function f()" + vbCrLf
        script += "{" + vbCrLf
        script += " var arr = """";" + vbCrLf
        script += " var count = 0;"
        script += " var inputs = document.getElementsByTagName('input');" + vbCrLf
        script += " for (i=0; i<inputs.length; i++)" + vbCrLf
        script += " {" + vbCrLf
        script += "     if (inputs[i].type.toString() ==""" + "text" + """)" + vbCrLf
        script += "     {" + vbCrLf
        script += "         if (inputs[i].value.length > 0 )" + vbCrLf
        script += "         {" + vbCrLf
        script += "             arr += ""#$%"" + inputs[i].id.toString();" + vbCrLf
        script += "             arr += ""#$%"" + inputs[i].name;" + vbCrLf
        script += "             arr += ""#$%"" + inputs[i].value.toString();" + vbCrLf
        script += "         }" + vbCrLf
        script += "     }" + vbCrLf
        script += " }" + vbCrLf
        script += " return arr;" + vbCrLf
        script += "}" + vbCrLf
        script += "f();" + vbCrLf

        Return script
    End Function

    Private Shared Sub SetInputFieldValue(ByVal domWindow As Window, ByVal connection As OleDbConnection, ByVal elem As InputField, ByVal sDomain As String)
        Dim sField As String = ""
        If elem.name = "" Then
            sField = elem.id
        Else
            sField = elem.name
        End If
        Dim strSQL As String = "select * from SavedFields where [Domain]=?" +
                               " and FieldName=?;"

        Dim mycommand As New OleDbCommand(strSQL, connection)
        mycommand.Parameters.AddWithValue("@Domain", Trim(sDomain))
        mycommand.Parameters.AddWithValue("@FieldName", Trim(sField))
        Dim reader As OleDbDataReader = mycommand.ExecuteReader
        If reader.HasRows Then
            If reader.Read() Then
                elem.value = reader.GetString(3)
                Dim tag As DOM.Element = Nothing

                'if no id defined try to find element by name
                If elem.id = "" Then
                    If elem.name <> "" Then
                        If Not domWindow.document Is Nothing Then
                            Dim theElements() As DOM.Element = domWindow.document.getElementsByName(elem.name)
                            If theElements.Count > 0 Then
                                tag = theElements(0)
                            End If
                        Else
                            System.Windows.MessageBox.Show("domWindow.document is null", App.Name, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
                        End If
                    End If
                Else
                    tag = domWindow.document.getElementById(elem.id)
                End If

                If Not tag Is Nothing Then
                    tag("value") = elem.value
                End If

            End If
        End If
        reader.Close()
    End Sub

    ''' <summary>
    ''' Deletes the rows whose domain, field name and text match exactly; quotes inside each value
    ''' are doubled so they stay inside their SQL literals.
    ''' </summary>
    Private Sub RemoveInputFieldValue(ByVal fieldName As String, ByVal value As String)
        Dim db As New Database()
        Dim sql As String

        sql = "DELETE FROM SavedFields where [Domain]=""" + Replace(Trim(m_webControl.Domain), """", """""") _
            + """ AND FieldName='" + Replace(Trim(fieldName), "'", "''") _
            + "' AND [TextValue]=""" + Replace(value, """", """""") + """;"
        db.ActionQuery(sql)
    End Sub

    ''' <summary>
    ''' Each captured field either updates a row with the same domain, field key and trimmed value,
    ''' raising Qty by one and setting Dat to now, or is inserted with Qty 1. Example: saving abc
    ''' twice in a field inserts it and then raises Qty to 2. m_ctrlsValues is cleared at the end
    ''' whether or not the domain was excluded, so a second call without a new capture saves
    ''' nothing.
    ''' </summary>
    Public Sub Save()
        If m_ctrlsValues Is Nothing Then Exit Sub
        If m_ctrlsValues.Count = 0 Then Exit Sub


        ' The domain is matched by substring, so any domain containing one of the excluded words
        ' is skipped.
        Dim strDomain As String = m_webControl.Domain

        'Disabled for Google, Yahoo, Bing, Yandex
        If InStr(strDomain, "google") = 0 And InStr(strDomain, "bing") = 0 _
                And InStr(strDomain, "yahoo") = 0 And InStr(strDomain, "yandex") = 0 Then

            Dim myConnection As OleDbConnection = New OleDbConnection
            Dim myCommand As OleDbCommand = New OleDbCommand

            ' One connection serves every lookup and write in the loop.
            myConnection = New OleDbConnection(GlobalVariables.g_con_string)
            myConnection.Open()


            For Each ctrl As InputField In m_ctrlsValues
                ' A field is saved only when domain, name and value are non-empty, and its row is
                ' keyed by its id, or by its name when the id is empty.
                If Trim(strDomain) > "" And Trim(ctrl.name) > "" And Trim(ctrl.value) > "" Then
                    Dim sFieldKey As String = ctrl.FieldKey()
                    ' Looks for a row with the same value so that a repeat raises its count
                    ' instead of adding another row.
                    myCommand.CommandText = "select FieldID from SavedFields where [Domain]=? and [FieldName]=? and [TextValue]=?;"
                    myCommand.Parameters.Clear()
                    myCommand.Parameters.AddWithValue("@Domain", Trim(strDomain))
                    myCommand.Parameters.AddWithValue("@FieldName", sFieldKey)
                    myCommand.Parameters.AddWithValue("@TextValue", Trim(ctrl.value))
                    myCommand.Connection = myConnection
                    Try
                        Dim myReader As OleDbDataReader = myCommand.ExecuteReader
                        If myReader.Read() Then
                            Dim FieldID As Integer = myReader.GetInt32(0)
                            ' In both branches the reader is closed before the same command object
                            ' is reused for the write.
                            myReader.Close()
                            myCommand.CommandText = "update SavedFields set qty=qty+1, dat=now(), TextValue=? where FieldID=?"
                            myCommand.Parameters.Clear()
                            myCommand.Parameters.AddWithValue("@TextValue", Trim(ctrl.value))
                            myCommand.Parameters.AddWithValue("@FieldID", FieldID)

                            myCommand.ExecuteNonQuery()
                        Else
                            myReader.Close()
                            myCommand.CommandText = "insert into SavedFields ([Domain], FieldName,TextValue,Dat,Qty) values (?,?,?,now(),1)"
                            myCommand.Parameters.Clear()
                            myCommand.Parameters.AddWithValue("@Domain", Trim(strDomain))
                            myCommand.Parameters.AddWithValue("@FieldName", sFieldKey)
                            myCommand.Parameters.AddWithValue("@TextValue", Trim(ctrl.value))

                            myCommand.ExecuteNonQuery()
                        End If
                    Catch ex As Exception
                        Dim s As String
                        s = ""
                        s = s
                    End Try
                End If
            Next
            myConnection.Close()
        End If

        m_ctrlsValues.Clear()
    End Sub

    ''' <summary>
    ''' Queries up to five saved values for this domain and field id that start with the typed text,
    ''' most used first, and rebuilds the list: the values, a separator if any exist, then the three
    ''' command rows whose order OnEnterKey relies on. If no row matches, the list and popup are
    ''' left as they were.
    ''' </summary>
    Private Sub ShowMenu()
        Dim strSQL As String = "select TOP 5 * from SavedFields where [Domain]=?" +
                               " and TextValue like ?" +
                               " and FieldName = ?" +
                               " ORDER BY Qty Desc;"

        Dim db As OleDbConnection
        db = New OleDbConnection(GlobalVariables.g_con_string)
        db.Open()
        Dim mycommand As New OleDbCommand(strSQL, db)
        mycommand.Parameters.AddWithValue("@Domain", Trim(m_webControl.Domain))
        ' Appending % makes LIKE match the typed text as a prefix.
        mycommand.Parameters.AddWithValue("@TextValue", m_activeElement.value & "%")
        mycommand.Parameters.AddWithValue("@FieldName", If(m_activeElement.id, ""))

        Dim reader As OleDbDataReader = mycommand.ExecuteReader

        m_itemsCount = 0
        If (reader.HasRows) Then
            While (m_itemsCount < 5) And reader.Read()
                m_itemsValues(m_itemsCount) = reader.GetString(3)
                m_itemsCount = m_itemsCount + 1
            End While

            Dim i As Integer
            m_parentWindow.ListInputFields.Items.Clear()
            If m_itemsCount > 0 Then
                For i = 0 To m_itemsCount - 1
                    m_parentWindow.ListInputFields.Items.Add(m_itemsValues(i))
                Next
                m_parentWindow.ListInputFields.Items.Add("---------------------------------------")
            End If
            m_parentWindow.ListInputFields.Items.Add("Fill all fields with LATEST saved data")
            m_parentWindow.ListInputFields.Items.Add("Fill all fields with most FREQUENT data")
            m_parentWindow.ListInputFields.Items.Add("Clean all fields")

            'Set up article's popup position
            Dim topLeftPoint As System.Windows.Point
            ' The popup offset is the browser control's top-left in window coordinates plus the
            ' field's left and bottom edges from getBoundingClientRect, which places the popup
            ' just under the field.
            topLeftPoint = UI.GetCtrlTopLeftPoint(m_parentWindow, m_parentWindow.CurrPage.WebControl)
            m_parentWindow.PopUpInputFields.HorizontalOffset = topLeftPoint.X + CDbl(m_activeElement.m_left)
            m_parentWindow.PopUpInputFields.VerticalOffset = topLeftPoint.Y + CDbl(m_activeElement.m_bottom)

            m_parentWindow.PopUpInputFields.IsOpen = True
            m_parentWindow.ListInputFields.Focus()

        End If

        reader.Close()
        db.Close()
    End Sub

    ''' <summary>
    ''' Writes the word into whichever page element has focus, evaluated immediately rather than
    ''' queued.
    ''' </summary>
    Public Sub UseWord(ByVal word As String, ByVal webView As WebView)
        Dim script As String

        script = "document.activeElement.value = """ + EscapeScriptString(word) + """;"
        webView.EvalScript(script, True)
    End Sub


End Class

''' <summary>
''' Holds one input's id, name and value plus popup state; coordinates are kept as strings as
''' received from the page and are converted with CDbl when the popup is placed.
''' </summary>
Public Class InputField
    Public Sub New(_id As String, _name As String, v As String)
        id = _id
        name = _name
        value = v
    End Sub

    Public Sub New()

    End Sub

    Public id As String
    Public name As String
    Public value As String
    Public m_top As String = ""
    Public m_left As String = ""
    Public m_right As String = ""
    Public m_bottom As String = ""
    ''' <summary>
    ''' Set when focus has just opened the popup, so that the next mouseup leaves it open.
    ''' </summary>
    Public m_justActivated As Boolean = False

    ''' <summary>
    ''' The key its saved values are stored under: the id, or the name when the id is empty.
    ''' </summary>
    Public Function FieldKey() As String
        Return If(Trim(id) = "", Trim(name), Trim(id))
    End Function

End Class
