' Holds one saved browser tab's stored state: its index, address, zoom and scroll offsets.
' ReadList turns every row of an OleDb reader into a collection, while the two Read overloads fill
' an existing instance from the reader's current row or from a DataRow. All three take the index
' from column 0 and the rest by column name, using 100 for a null zoom and 0 for a null scroll
' value. GetSafeOrdinal lets the reader paths accept result sets that have no scroll columns.
Imports System.Collections.ObjectModel
Imports System.Data.OleDb

Public Class SavedTab
    Protected mIdx As Long
    Protected mUrl As String
    Protected mZoomFactor As Double
    Protected mScrollX As Int16
    Protected mScrollY As Int16

    Public Property Idx() As Long
        Get
            Return mIdx
        End Get
        Set(ByVal value As Long)
            mIdx = value
        End Set
    End Property

    Public Property Url() As String
        Get
            Return mUrl
        End Get
        Set(ByVal value As String)
            mUrl = value
        End Set
    End Property

    Public Property ZoomFactor() As Double
        Get
            Return mZoomFactor
        End Get
        Set(ByVal value As Double)
            mZoomFactor = value
        End Set
    End Property

    Public Property ScrollX() As Int16
        Get
            Return mScrollX
        End Get
        Set(ByVal value As Int16)
            mScrollX = value
        End Set
    End Property

    Public Property ScrollY() As Int16
        Get
            Return mScrollY
        End Get
        Set(ByVal value As Int16)
            mScrollY = value
        End Set
    End Property

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Zoom arrives as Decimal and widens into the Double field, matching the type ReadList
    ''' produces.
    ''' </summary>
    Public Sub New(ByVal pIdx As Long, ByVal pUrl As String, ByVal pZoomFactor As Decimal, ByVal pScrollX As Int16, ByVal pScrollY As Int16)
        mIdx = pIdx
        mUrl = pUrl
        mZoomFactor = pZoomFactor
        mScrollX = pScrollX
        mScrollY = pScrollY
    End Sub

    ''' <summary>
    ''' Reads the reader to its end without closing it. An empty result gives an empty collection.
    ''' </summary>
    Public Shared Function ReadList(ByVal dr As OleDbDataReader) As ObservableCollection(Of SavedTab)
        Dim tItems As New ObservableCollection(Of SavedTab)
        While dr.Read
            Dim pIdx As Long = 0
            Dim pUrl As String = String.Empty
            ' Column 0 is taken as the index whatever its name. A null leaves the index at 0.
            If Not dr.IsDBNull(0) Then
                pIdx = CType(dr.GetValue(0), Long)
            End If
            If Not dr.IsDBNull(dr.GetOrdinal("Address")) Then
                pUrl = dr.GetString(dr.GetOrdinal("Address"))
            End If
            Dim pZoomFactor As Decimal
            If dr.IsDBNull(dr.GetOrdinal("Zoom")) Then
                pZoomFactor = 100
            Else
                pZoomFactor = CType(dr.GetValue(dr.GetOrdinal("Zoom")), Decimal)
            End If

            Dim pScrollX As Int16
            ' A result of -1 from GetSafeOrdinal means the query has no ScrollX column, and that
            ' is treated the same as a null value.
            Dim cx As Int32 = GetSafeOrdinal(dr, "ScrollX")
            If cx < 0 Then
                pScrollX = 0
            Else
                If dr.IsDBNull(cx) Then
                    pScrollX = 0
                Else
                    ' The value goes through CInt and then narrows to Int16, so it must lie within
                    ' -32768 to 32767.
                    pScrollX = CInt(dr.GetValue(cx))
                End If
            End If

            Dim pScrollY As Int16
            cx = GetSafeOrdinal(dr, "ScrollY")
            If cx < 0 Then
                pScrollY = 0
            Else
                If dr.IsDBNull(cx) Then
                    pScrollY = 0
                Else
                    pScrollY = CInt(dr.GetValue(cx))
                End If
            End If
            tItems.Add(New SavedTab(pIdx, pUrl, pZoomFactor, pScrollX, pScrollY))
        End While
        Return tItems

    End Function

    ''' <summary>
    ''' Unlike ReadList, a null index or address leaves the field's previous value in place. Zoom
    ''' and both scroll offsets are always overwritten, with defaults of 100 and 0.
    ''' </summary>
    Public Sub Read(ByVal dr As OleDbDataReader)

        If Not dr.IsDBNull(0) Then
            mIdx = CType(dr.GetValue(0), Long)
        End If
        If Not dr.IsDBNull(dr.GetOrdinal("Address")) Then
            mUrl = dr.GetString(dr.GetOrdinal("Address"))
        End If
        If dr.IsDBNull(dr.GetOrdinal("Zoom")) Then
            mZoomFactor = 100
        Else
            mZoomFactor = CType(dr.GetValue(dr.GetOrdinal("Zoom")), Double)
        End If

        Dim cx As Int32 = GetSafeOrdinal(dr, "ScrollX")
        If cx < 0 Then
            mScrollX = 0
        Else
            If dr.IsDBNull(cx) Then
                mScrollX = 0
            Else
                mScrollX = CInt(dr.GetValue(cx))
            End If
        End If

        cx = GetSafeOrdinal(dr, "ScrollY")
        If cx < 0 Then
            mScrollY = 0
        Else
            If dr.IsDBNull(cx) Then
                mScrollY = 0
            Else
                mScrollY = CInt(dr.GetValue(cx))
            End If

        End If
    End Sub

    ''' <summary>
    ''' Expects Address, Zoom, ScrollX and ScrollY columns in the row's table, since IsNull by name
    ''' has no fallback like GetSafeOrdinal.
    ''' </summary>
    Public Sub Read(ByVal row As DataRow)
        If Not row.IsNull(0) Then
            mIdx = CType(row(0), Long)
        End If
        If Not row.IsNull("Address") Then
            mUrl = CType(row.Item("Address"), String)
        End If
        If row.IsNull("Zoom") Then
            mZoomFactor = 100
        Else
            mZoomFactor = CType(row.Item("Zoom"), Double)
        End If

        If row.IsNull("ScrollX") Then
            mScrollX = 0
        Else
            mScrollX = CInt(row.Item("ScrollX"))
        End If
        If row.IsNull("ScrollY") Then
            mScrollY = 0
        Else
            mScrollY = CInt(row.Item("ScrollY"))
        End If
    End Sub

    ''' <summary>
    ''' GetOrdinal throws when the name is absent. Any exception becomes -1, so callers can fall
    ''' back to a default.
    ''' </summary>
    Protected Shared Function GetSafeOrdinal(ByVal dr As OleDbDataReader, ByVal fieldName As String) As Int32
        Dim tmp As Int32 = 0
        Try
            tmp = dr.GetOrdinal(fieldName)
        Catch ex As Exception
            tmp = -1
        End Try
        Return tmp
    End Function

End Class
