' Lets the user pick one address-bar search source, two parallel-search sources and one References
' source, and saves them to the Options table. Instance keeps a single window at a time, sizes it
' to 80% of its owner and shows it modally. The Closed handler clears the shared instance, so the
' next call builds a new one. On load, Database fills the three panels and
' checkExistingSearchEngine marks the saved choices. Apply runs Validate, which counts the checked
' controls in each panel, writes each panel that has the right count and refreshes the globals
' through Fillg_sSearch.
Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents

Partial Public Class SearchEngine
    Dim DB As Database
    Dim dt As DataTable
    Private Shared m_Instance As SearchEngine

    ''' <summary>
    ''' Size, owner and taskbar settings are applied only when a new window is created. By the time
    ''' ShowDialog returns, the returned window has already been closed.
    ''' </summary>
    Public Shared Function Instance(ByRef pOwner As Window) As SearchEngine
        If m_Instance Is Nothing Then
            m_Instance = New SearchEngine
            With m_Instance
                .Height = pOwner.Height * 0.8
                .Width = pOwner.Width * 0.8
                .ShowInTaskbar = False
                .Owner = pOwner
            End With
        End If
        Dim shown As SearchEngine = m_Instance
        shown.ShowDialog()
        Return shown
    End Function

    Private Sub Window_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs)
        DB = New Database
        DB.FillPanel1(panel1)
        DB.FillPanel2(panel2)
        DB.FillPanel3(panel3)

        'Mark search engine if exists in DB
        checkExistingSearchEngine(panel1, "SELECT [g_s_SearchEngine] FROM [Options]")
        checkExistingSearchEngine(panel2, "SELECT [g_s_ParallelSearch_Name1], [g_s_ParallelSearch_Name2] FROM [Options]")
        checkExistingSearchEngine(panel3, "SELECT [g_bo_ReferencesQueryString] FROM [Options]")

    End Sub
    ''' <summary>
    ''' Reads the saved values from the first row of the query result, then checks and bolds each
    ''' child whose Content equals one of them. panel2 holds CheckBoxes compared against both
    ''' columns; the other panels hold RadioButtons compared against column 0. Any exception, such
    ''' as an empty result making Rows(0) fail, just leaves that child unmarked.
    ''' </summary>
    Public Sub checkExistingSearchEngine(ByVal panel As StackPanel, ByVal query As String)
        dt = DB.SelectDt(query)
        Dim i As Integer
        For i = 0 To panel.Children.Count - 1
            If panel.Name = "panel2" Then
                Dim _radio_checkBox As CheckBox = New CheckBox
                _radio_checkBox = CType(panel.Children(i), CheckBox)
                Try
                    ' Or does not short-circuit, so both columns are compared, and the comparison
                    ' of Content with the column value is late-bound.
                    If _radio_checkBox.Content = dt.Rows(0).ItemArray(0) Or _radio_checkBox.Content = dt.Rows(0).ItemArray(1) Then
                        _radio_checkBox.IsChecked = True
                        _radio_checkBox.FontWeight = FontWeights.Bold
                    End If
                Catch ex As Exception
                End Try
            Else
                Dim _radio_Btn As RadioButton = CType(panel.Children(i), RadioButton)
                If panel.Name = "panel3" Then
                    Try
                        If _radio_Btn.Content = dt.Rows(0).ItemArray(0) Then
                            _radio_Btn.IsChecked = True
                            _radio_Btn.FontWeight = FontWeights.Bold
                        End If
                    Catch ex As Exception

                    End Try
                Else
                    Try
                        If _radio_Btn.Content = dt.Rows(0).ItemArray(0) Then
                            _radio_Btn.IsChecked = True
                            _radio_Btn.FontWeight = FontWeights.Bold
                        End If
                    Catch ex As Exception
                    End Try
                End If
            End If

        Next
    End Sub

    ''' <summary>
    ''' Adds to qty instead of setting it, so the caller resets its counter to 0 first. Every child
    ''' must be a RadioButton, or the CType throws.
    ''' </summary>
    Public Sub ValidateRadioPanel(ByRef panel As StackPanel, ByRef list As ArrayList, ByRef qty As Integer)
        For i = 0 To panel.Children.Count - 1
            Dim _radio_Btn As RadioButton = CType(panel.Children(i), RadioButton)
            If _radio_Btn.IsChecked = True Then
                qty += 1
                list.Add(_radio_Btn.Content)
            End If
        Next
    End Sub
    Public Sub ValidateCheckBoxesPanel(ByRef panel As StackPanel, ByRef list As ArrayList, ByRef qty As Integer)
        For i = 0 To panel.Children.Count - 1
            Dim _radio_checkBox As CheckBox = New CheckBox
            _radio_checkBox = CType(panel.Children(i), CheckBox)
            If _radio_checkBox.IsChecked = True Then
                qty += 1
                list.Add(_radio_checkBox.Content)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Panel 1 must have exactly one choice, or the method returns at once without checking the
    ''' others. Panels 2 and 3 are checked independently, each valid panel is written immediately,
    ''' and quotes are doubled for the SQL literals. For example, with three parallel sources
    ''' checked, panel 2 shows the "3 sources" message and is not saved, while a valid panel 3 is
    ''' still written and the result is False.
    ''' </summary>
    Public Function Validate() As Boolean
        Dim iCount As Integer
        Dim result As Boolean = True
        Dim tmpList As ArrayList

        'Validate Radio Panel 1, only 1 answer will be accepted. Automatically updates DB
        iCount = 0
        tmpList = New ArrayList
        ValidateRadioPanel(panel1, tmpList, iCount)
        If iCount <> 1 Then
            'User skipped a question or answered more than one question
            MsgBox("Please select only 1 source for search using the Address Field.", MsgBoxStyle.Exclamation, "Action validation")
            Return False
        Else
            g_s_SearchEngineName = tmpList(0).ToString
            DB.ActionQuery("UPDATE Options SET g_s_SearchEngine='" & g_s_SearchEngineName.Replace("'", "''") & "'")
        End If

        '2)Validate Panel2 2, only 2 answers will be accepted. Automatically updates DB
        iCount = 0
        tmpList = New ArrayList
        ValidateCheckBoxesPanel(panel2, tmpList, iCount)

        If iCount = 0 Then
            MsgBox("No sources for parallel search are selected. Please select 2 sources for parallel search.", MsgBoxStyle.Exclamation, "Action validation")
            result = False
        ElseIf iCount = 1 Then
            MsgBox("Only 1 source for parallel search is selected. Please select 2 sources for parallel search.", MsgBoxStyle.Exclamation, "Action validation")
            result = False
        ElseIf iCount > 2 Then
            MsgBox(iCount & " sources for parallel search are selected. Please keep only 2 sources for parallel search.", MsgBoxStyle.Exclamation, "Action validation")
            result = False
        ElseIf iCount = 2 And tmpList.Count = 2 Then
            DB.ActionQuery("UPDATE Options SET g_s_ParallelSearch_Name1 = '" & tmpList(0).ToString.Replace("'", "''") & "', g_s_ParallelSearch_Name2 = '" & tmpList(1).ToString.Replace("'", "''") & "'")
        End If

        '3)Validate Panel3 3. Only 1 answer will be accepted. Automatically updates DB
        iCount = 0
        tmpList = New ArrayList
        ValidateRadioPanel(panel3, tmpList, iCount)
        If iCount = 1 Then
            DB.ActionQuery("UPDATE Options SET g_bo_ReferencesQueryString = '" & tmpList(0).ToString.Replace("'", "''") & "'")
        Else
            'User skipped a question or answered more than one question
            MsgBox("Please select only 1 source to obtain References.", MsgBoxStyle.Exclamation, "Action validation")
            result = False
        End If

        ' Runs whenever panel 1 passed, even if a later panel failed, so the globals reflect
        ' whatever was saved.
        DB.Fillg_sSearch()
        Return result
    End Function

    ''' <summary>
    ''' A failed check keeps the window open, though panels that passed have already been saved.
    ''' </summary>
    Private Sub buttonApply_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles buttonApply.Click
        If Validate() Then
            Me.Close()
        End If
    End Sub

    Private Sub SearchEngine_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Closed
        m_Instance = Nothing
    End Sub

End Class
