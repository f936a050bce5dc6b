''' <summary>
''' Favorite entry that extends SavedTab with a description, a domain, a sort order and a grid cell.
''' The row and column are packed into the stored description as description;;;row;;;col and are
''' unpacked whenever a record is read, so Description holds only the plain text. Bookmarks sort by
''' OrderIndex, which is persisted in the Qty column.
''' </summary>
Public Class Bookmark
    Inherits SavedTab
    Implements IComparable


    Private m_description As String = ""
    Private m_domain As String = ""
    Private m_orderIndex As Integer = 0
    ''' <summary>
    ''' These fields are declared without a type, so they hold Object values; GridRowIndex and
    ''' GridColIndex convert them to Integer.
    ''' </summary>
    Private m_gridRowIndex = 0
    Private m_gridColIndex = 0

    Public Property Description As String
        Set(value As String)
            m_description = value
        End Set
        Get
            Return m_description
        End Get
    End Property

    Public Property Domain As String
        Set(value As String)
            m_domain = value
        End Set
        Get
            Return m_domain
        End Get
    End Property

    Public Property GridColIndex As Integer
        Set(value As Integer)
            m_gridColIndex = value
        End Set
        Get
            Return m_gridColIndex
        End Get
    End Property

    Public Property GridRowIndex As Integer
        Set(value As Integer)
            m_gridRowIndex = value
        End Set
        Get
            Return m_gridRowIndex
        End Get
    End Property

    Public Property OrderIndex As Integer
        Set(value As Integer)
            m_orderIndex = value
        End Set
        Get
            Return m_orderIndex
        End Get
    End Property

    Public Function BuildDescriptionString() As String
        Return Bookmark.BuildDescriptionString(m_description, m_gridRowIndex, m_gridColIndex)
    End Function

    ''' <summary>
    ''' For description "News", row 2 and column 3, the result is "News;;;2;;;3", which is the
    ''' format ReadValuesFromDescription parses back.
    ''' </summary>
    Public Shared Function BuildDescriptionString(ByVal description As String, ByVal rowIndex As Integer, ByVal colIndex As Integer) As String
        Dim sep As String = ";;;"
        Return description & sep & rowIndex.ToString() & sep & colIndex.ToString()
    End Function


    Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
        ' obj must be a Bookmark or the cast throws. Equal OrderIndex values compare as 0, so this
        ' method does not decide their relative order.
        Dim otherBookmark As Bookmark = CType(obj, Bookmark)

        If Me.m_orderIndex < otherBookmark.m_orderIndex Then
            Return -1
        ElseIf Me.m_orderIndex > otherBookmark.m_orderIndex Then
            Return 1
        Else
            Return 0
        End If
    End Function

    Public Overloads Sub Read(dr As System.Data.OleDb.OleDbDataReader)
        MyBase.Read(dr)

        ' A negative ordinal means the column is absent. Absent and NULL columns both fall back to
        ' empty text or 0.
        Dim index As Integer = SavedTab.GetSafeOrdinal(dr, "Description")
        If index < 0 Then
            m_description = ""
        Else
            If dr.IsDBNull(index) Then
                m_description = ""
            Else
                m_description = CType(dr.GetValue(index), String)
                Me.ReadValuesFromDescription()
            End If
        End If

        index = SavedTab.GetSafeOrdinal(dr, "Domain")
        If index < 0 Then
            m_domain = ""
        Else
            If dr.IsDBNull(index) Then
                m_domain = ""
            Else
                m_domain = CType(dr.GetValue(index), String)
            End If
        End If

        index = SavedTab.GetSafeOrdinal(dr, "Qty")
        If index < 0 Then
            m_orderIndex = 0
        Else
            If dr.IsDBNull(index) Then
                m_orderIndex = 0
            Else
                ' Qty is converted through its string form, so non-numeric text makes
                ' Integer.Parse throw.
                m_orderIndex = Integer.Parse(CStr(dr.GetValue(index)))
            End If
        End If
    End Sub


    Public Overloads Sub Read(row As System.Data.DataRow)
        MyBase.Read(row)

        If row.IsNull("Description") Then
            m_description = ""
        Else
            m_description = CType(row("Description"), String)
            Me.ReadValuesFromDescription()
        End If

        If row.IsNull("Domain") Then
            m_domain = ""
        Else
            m_domain = CType(row("Domain"), String)
        End If

        If row.IsNull("Qty") Then
            m_orderIndex = 0
        Else
            m_orderIndex = Integer.Parse(CStr(row("Qty")))
        End If
    End Sub

    Private Sub ReadValuesFromDescription()
        Dim separator As String = ";;;"

        If m_description.Contains(separator) Then
            Dim s As String = m_description
            m_description = ""
            ' Copies characters up to the first separator, so a description that itself contains
            ' ;;; is cut at that point. The outer Contains check guarantees the separator is
            ' reached before s runs out.
            Do While Not s.StartsWith(separator)
                m_description = m_description & s(0)
                s = s.Substring(1)
            Loop

            If s.StartsWith(separator) Then
                s = s.Substring(separator.Length)
                Dim rowIndex As String = ""
                Do While s.Length > 0 AndAlso Not s.StartsWith(separator)
                    rowIndex = rowIndex & s(0)
                    s = s.Substring(1)
                Loop
                ' Empty or non-numeric text makes TryParse fail, which leaves the row index at 0.
                Integer.TryParse(rowIndex, m_gridRowIndex)

                If s.StartsWith(separator) Then
                    s = s.Substring(separator.Length)
                    Dim colIndex As String = s
                    ' Everything after the second separator is taken as the column, e.g. "3" in
                    ' "News;;;2;;;3".
                    Integer.TryParse(colIndex, m_gridColIndex)
                End If
            End If
        End If
    End Sub

    Public Sub Save()
        Dim db As New clsDB()
        ' Writes the packed description so the grid position survives a reload. Single quotes are
        ' doubled inside the SQL literals, and the row is matched by the inherited Idx.
        Dim strSQLstatement As String = "UPDATE [Favorites] SET [Qty] = " & OrderIndex.ToString & ", [Description] ='" & Replace(BuildDescriptionString(), "'", "''") & "', [Domain]='" & Replace(m_domain, "'", "''") & "'  WHERE [ID] = " & Me.Idx.ToString() & ";"
        Dim cn = New System.Data.OleDb.OleDbConnection(g_con_string)
        db.Update(strSQLstatement)
    End Sub

End Class
