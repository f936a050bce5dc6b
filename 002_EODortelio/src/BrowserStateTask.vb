''' <summary>
''' Queued state changes that BrowserState applies to an AutoSaveParams snapshot through DoJob, with
''' one subclass per kind of change. The scroll, URL and zoom tasks find a tab by its Idx and edit
''' only the first match. Closing renumbers and removes tabs, opening appends one, and the remaining
''' tasks replace the tab list or the window parameters outright.
''' </summary>
Public Class BrowserStateTask
    ''' <summary>
    ''' The base version does nothing.
    ''' </summary>
    Public Overridable Sub DoJob(ByRef params As AutoSaveParams)
    End Sub
End Class


Public Class BrowserStateTaskChangeScrollBarsPositions
    Inherits BrowserStateTask

    Private m_param As NewScrollBarsPositionsParam

    Sub New(ByVal param As NewScrollBarsPositionsParam)
        m_param = param
    End Sub

    Public Overrides Sub DoJob(ByRef saveParams As AutoSaveParams)
        For Each tab As SavedTab In saveParams.tabs
            ' If no tab has this Idx, the change is dropped.
            If tab.Idx = m_param.index Then
                tab.ScrollX = m_param.ScrollX
                tab.ScrollY = m_param.ScrollY
                Exit For
            End If
        Next
    End Sub

End Class


Public Class BrowserStateTaskChangeUrl
    Inherits BrowserStateTask

    Private m_param As NewUrlParam

    Sub New(ByVal param As NewUrlParam)
        m_param = param
    End Sub

    Public Overrides Sub DoJob(ByRef saveParams As AutoSaveParams)
        For Each tab As SavedTab In saveParams.tabs
            If tab.Idx = m_param.index Then
                tab.Url = m_param.newUrl
                Exit For
            End If
        Next
    End Sub

End Class


Public Class BrowserStateTaskChangeZoom
    Inherits BrowserStateTask

    Private m_param As NewZoomParam

    Sub New(ByVal param As NewZoomParam)
        m_param = param
    End Sub

    Public Overrides Sub DoJob(ByRef saveParams As AutoSaveParams)
        For Each tab As SavedTab In saveParams.tabs
            If tab.Idx = m_param.index Then
                tab.ZoomFactor = m_param.zoom
                Exit For
            End If
        Next
    End Sub

End Class


Public Class BrowserStateTaskClosePage
    Inherits BrowserStateTask

    Private m_index As Integer

    Sub New(ByVal index As Integer)
        m_index = index
    End Sub

    Public Overrides Sub DoJob(ByRef saveParams As AutoSaveParams)
        For Each tab As SavedTab In saveParams.tabs
            ' Tabs after the closed one move down by one. With Idx 0,1,2 and index 1 they become
            ' 0,1,1, and RemoveAt(1) then drops the original tab 1, leaving 0,1. This relies on
            ' list position matching Idx.
            If tab.Idx > m_index Then
                tab.Idx = tab.Idx - 1
            End If
        Next

        ' An index past the end only renumbers; nothing is removed.
        If saveParams.tabs.Count > m_index Then
            saveParams.tabs.RemoveAt(m_index)
        End If

    End Sub

End Class


Public Class BrowserStateTaskOpenPage
    Inherits BrowserStateTask

    Public Overrides Sub DoJob(ByRef saveParams As AutoSaveParams)
        ' Idx equals the current count, which is the new tab's position in the list.
        Dim newTab = New SavedTab(saveParams.tabs.Count, "", 100, 0, 0)
        saveParams.tabs.Add(newTab)
    End Sub

End Class


Public Class BrowserStateTaskSetTabs
    Inherits BrowserStateTask

    Private m_tabs As Collections.ObjectModel.Collection(Of SavedTab)

    Sub New(ByVal tabs As Collections.ObjectModel.Collection(Of SavedTab))
        m_tabs = tabs
    End Sub

    Public Overrides Sub DoJob(ByRef saveParams As AutoSaveParams)
        ' The collection itself is shared rather than copied, so later edits to it also change the
        ' snapshot.
        saveParams.tabs = m_tabs
    End Sub

End Class


Public Class BrowserStateTaskWindowDimensions
    Inherits BrowserStateTask

    Private m_param As WindowParams

    Sub New(ByVal param As WindowParams)
        m_param = param
    End Sub


    Public Overrides Sub DoJob(ByRef saveParams As AutoSaveParams)
        ' Replaces the whole window parameter object.
        saveParams.windowParams = m_param
    End Sub

End Class
