' A dialog for choosing exactly two reference sources for parallel search. On load it adds one
' checkbox per ReferencesSource row to the panel st, and pre-checks and bolds the two names saved
' in the options. Continue requires exactly two checked boxes, then re-reads the table to map the
' checked names to their Query and QueryID. It saves both names back to the options and sets
' DialogResult True. Cancel sets it False.
Imports System.Data.OleDb
Imports System.Data.SqlClient

Public Class SelectSearchEngine
  ''' <summary>
  ''' Written by Continue; callers read these names after the dialog returns True.
  ''' </summary>
  Public g_s_ParallelSearch_Name1 As String = ""
  Public g_s_ParallelSearch_Name2 As String = ""

  Public m_s_SearchString1 As String = ""
  Public m_s_SearchString2 As String = ""

  Private m_s_SearchEngine1 As String = ""
  Private m_s_SearchEngine2 As String = ""
  Private m_l_SearchEngineID1 As Integer
  Private m_l_SearchEngineID2 As Integer

  Public g_s_ParallelSearch_String1 As String
  Private g_s_ParallelSearch_String2 As String

  Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
    ShowSearchEngines()
  End Sub
  Friend Sub ShowSearchEngines()
    Dim cmd As OleDbCommand = Nothing

    cmd = New OleDbCommand()

    Dim Connection As OleDbConnection = New OleDbConnection(g_con_string)
    Connection.Open()

    cmd.Connection = Connection
    cmd.CommandText = "SELECT Name FROM ReferencesSource;"

    Dim s_Name1 As String
    s_Name1 = Database.GetOptionsVariableValue("g_s_ParallelSearch_Name1")

    Dim s_Name2 As String
    s_Name2 = Database.GetOptionsVariableValue("g_s_ParallelSearch_Name2")

    Dim rdr As OleDbDataReader = Nothing
    Dim s_Name As String
    Dim cmdCheckbox As CheckBox
    Try
      rdr = cmd.ExecuteReader()
      If rdr.HasRows Then
        While rdr.Read()
          s_Name = rdr.GetString(0)
          cmdCheckbox = New CheckBox()
          ' The checkbox text is the source Name, which Continue later matches against the table
          ' rows.
          cmdCheckbox.Content = s_Name
          st.Children.Add(cmdCheckbox)
          If s_Name = s_Name1 Or s_Name = s_Name2 Then
            cmdCheckbox.FontWeight = FontWeights.Bold
            cmdCheckbox.IsChecked = True
          End If
        End While
      End If
    Catch ex As Exception
      MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Sources")
    End Try

    ' The Catch does not rethrow, so the reader and connection are closed here on both paths.
    If rdr IsNot Nothing Then rdr.Close()
    Connection.Close()

  End Sub
  Private Sub cmdCancel_Click(sender As Object, e As RoutedEventArgs) Handles cmdCancel.Click
    DialogResult = False
    Close()
  End Sub
  ''' <summary>
  ''' This attribute lets the method's Catch receive corrupted-state exceptions such as access
  ''' violations, which .NET otherwise does not hand to managed handlers.
  ''' </summary>
  <System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions()>
  Private Sub cmdContinue_Click(sender As Object, e As RoutedEventArgs) Handles cmdContinue.Click

    Dim i_Count As Integer = 0
    For Each ctl As Object In st.Children
      ' IsChecked is a Nullable Boolean, and an unset value counts as unchecked in this test.
      If CType(ctl, CheckBox).IsChecked Then
        i_Count = i_Count + 1
      End If
    Next
    If i_Count = 0 Then
      MsgBox("No sources are marked. Please select 2 sources for parallel search.", MsgBoxStyle.Exclamation, "Action validation")
      Exit Sub
    End If
    If i_Count = 1 Then
      MsgBox("Only 1 source is marked. Please select 2 sources for parallel search.", MsgBoxStyle.Exclamation, "Action validation")
      Exit Sub
    End If
    If i_Count > 2 Then
      MsgBox(i_Count & " sources are marked. Please keep only 2 sources for parallel search.", MsgBoxStyle.Exclamation, "Action validation")
      Exit Sub
    End If

    ' The slots are cleared so the empty-slot test below fills slot 1 first on every click.
    m_s_SearchString1 = ""
    m_s_SearchString2 = ""

    Dim iCounter As Integer = 0
    Dim Connection As OleDbConnection = New OleDbConnection(g_con_string)
    Connection.Open()

    Dim cmd As OleDbCommand = New OleDbCommand()
    cmd.Connection = Connection
    cmd.CommandText = "SELECT Name, Query, QueryID FROM ReferencesSource;"

    Dim s_Name As String
    Dim s_Query As String
    Dim s_DatabaseIconPath As String
    Dim l_QueryID As Integer
    Dim rdr As OleDbDataReader = Nothing

    Try
      rdr = cmd.ExecuteReader()

      If rdr.HasRows Then
        While rdr.Read()
          s_Name = rdr.GetString(0)
          s_Query = rdr.GetString(1)
          l_QueryID = rdr.GetValue(2)

          ' Checked rows fill the slots in table order: with rows A, B, C and only B and C
          ' checked, B becomes slot 1, C becomes slot 2, and reading stops.
          For Each ctl As Object In st.Children
            If CStr(ctl.Content) = s_Name Then
              If CType(ctl, CheckBox).IsChecked Then
                If m_s_SearchString1 = "" Then
                  m_s_SearchString1 = s_Query
                  m_s_SearchEngine1 = l_QueryID
                  m_l_SearchEngineID1 = l_QueryID
                  g_s_ParallelSearch_Name1 = ctl.Content
                Else
                  m_s_SearchString2 = s_Query
                  m_s_SearchEngine2 = s_Query
                  m_l_SearchEngineID2 = l_QueryID
                  g_s_ParallelSearch_Name2 = ctl.Content
                  Exit While
                End If
              End If
              ' The row's name has matched its checkbox, so the inner search ends whether or not
              ' the box was checked.
              Exit For
            End If
          Next
        End While
      End If
    Catch ex As Exception
      ' Returning here leaves DialogResult unset, so the dialog stays open.
      MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Sources")
      If rdr IsNot Nothing Then rdr.Close()
      Connection.Close()
      Exit Sub
    End Try

    If rdr IsNot Nothing Then rdr.Close()
    Connection.Close()
    g_s_ParallelSearch_String1 = m_s_SearchString1
    g_s_ParallelSearch_String2 = m_s_SearchString2

    ' These saved names are what ShowSearchEngines uses to pre-check the boxes on the next load.
    Database.SetOptionsVariableValue("g_s_ParallelSearch_Name1", g_s_ParallelSearch_Name1)
    Database.SetOptionsVariableValue("g_s_ParallelSearch_Name2", g_s_ParallelSearch_Name2)

    DialogResult = True
    Close()
  End Sub
End Class
