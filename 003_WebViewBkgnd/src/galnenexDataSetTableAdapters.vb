Imports Mono.Data.Sqlite

' Table adapters of galnenexDataSet, on the SQLite database named by My.Settings.galnenexConnectionString.
Namespace galnenexDataSetTableAdapters

    Public Class IgnoreTableAdapter

        ''' <summary>Loads the names of the block list.</summary>
        Public Function Fill(ByVal dataTable As galnenexDataSet.IgnoreDataTable) As Integer
            ' Each call opens its own connection from the setting. DbDataAdapter.Fill opens and
            ' closes that connection itself, and Using disposes both objects even when the query
            ' throws.
            Using connection As New SqliteConnection(My.Settings.galnenexConnectionString),
                  adapter As New SqliteDataAdapter("SELECT Name, name2 FROM Ignore", connection)
                dataTable.Clear()
                ' Returns the number of rows read. The loaded rows come in as Unchanged, so Update
                ' skips them until they are edited.
                Return adapter.Fill(dataTable)
            End Using
        End Function
    End Class

    Public Class VisitedSitesTableAdapter

        ''' <summary>
        ''' This one list drives the SELECT, the INSERT and the UPDATE, so a column added here is
        ''' both read and written. ID is not in it, because the database assigns ID on insert.
        ''' </summary>
        Private Const Columns As String = "Address, Date__, Qty, Size, DateOfSizeEstimation, AscText, Description, boPictureCompleted, boAscTextCompleted, Domain, Zoom"

        ''' <summary>Loads the visit log.</summary>
        Public Function Fill(ByVal dataTable As galnenexDataSet.VisitedSitesDataTable) As Integer
            Using connection As New SqliteConnection(My.Settings.galnenexConnectionString),
                  adapter As New SqliteDataAdapter("SELECT ID, " & Columns & " FROM VisitedSites", connection)
                dataTable.Clear()
                Return adapter.Fill(dataTable)
            End Using
        End Function

        ''' <summary>Writes the added and changed rows of the visit log; an added row takes the ID the database gives it.</summary>
        Public Function Update(ByVal dataTable As galnenexDataSet.VisitedSitesDataTable) As Integer
            Dim count As Integer = 0
            ' Trimming lets each name serve as a parameter name: "Address, Date__" gives
            ' "@Address" and "@Date__".
            Dim names() As String = Columns.Split(","c).Select(Function(c) c.Trim()).ToArray()
            Using connection As New SqliteConnection(My.Settings.galnenexConnectionString)
                connection.Open()
                For Each row As galnenexDataSet.VisitedSitesRow In dataTable.Rows
                    ' Only Added and Modified rows are written. This method issues no DELETE, so a
                    ' row marked Deleted is left alone in both the database and the table.
                    If row.RowState <> DataRowState.Added AndAlso row.RowState <> DataRowState.Modified Then Continue For
                    Using command As New SqliteCommand(connection)
                        If row.RowState = DataRowState.Added Then
                            ' The batch ends with last_insert_rowid(), so ExecuteScalar returns
                            ' the new row's ID. For an UPDATE it returns Nothing, and that value
                            ' is not read.
                            command.CommandText = "INSERT INTO VisitedSites (" & Columns & ") VALUES (@" & String.Join(", @", names) & "); SELECT last_insert_rowid()"
                        Else
                            command.CommandText = "UPDATE VisitedSites SET " & String.Join(", ", names.Select(Function(n) n & " = @" & n)) & " WHERE ID = @ID"
                            command.Parameters.AddWithValue("@ID", row.ID)
                        End If
                        For Each name As String In names
                            command.Parameters.AddWithValue("@" & name, row(name))
                        Next
                        Dim id As Object = command.ExecuteScalar()
                        If row.RowState = DataRowState.Added Then row.ID = CInt(id)
                    End Using
                    ' AcceptChanges runs only after the command succeeds. If a command throws, its
                    ' row stays Added or Modified and the next Update writes it again. Rows
                    ' earlier in the loop are already committed, since no transaction spans the
                    ' loop.
                    row.AcceptChanges()
                    count += 1
                Next
            End Using
            Return count
        End Function
    End Class
End Namespace
