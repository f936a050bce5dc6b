''' <summary>
''' Collects tab and window changes and applies them to an AutoSaveParams snapshot that is later
''' written to the database. Each public change call starts a low-priority thread that only enqueues
''' a task object. RecordOrder and WaitForTurn chain these threads so tasks enter the queue in call
''' order, while a one-slot semaphore guards the queue and snapshot. SaveDelayed applies up to ten
''' queued tasks; SaveRightNow joins every tracked thread, drains the queue and writes the snapshot.
''' </summary>
Public Class BrowserState
    Public m_saveParams As New AutoSaveParams

    ''' <summary>
    ''' One slot, so only one thread at a time holds it while using m_queue or m_saveParams.
    ''' </summary>
    Private m_semaphore As New Threading.Semaphore(1, 1)
    Private m_WindowParamsSavedTime As DateTime = New DateTime(1900, 1, 1, 0, 0, 0)
    Private m_firstSaveOfWindowsParams As Boolean = True
    Private m_queue As New Queue(Of BrowserStateTask)
    Private m_threadPool As New List(Of Threading.Thread)
    Private m_lastThread As Threading.Thread = Nothing
    ''' <summary>
    ''' Maps each started thread to the one started just before it. The entry is removed when that
    ''' thread takes its turn.
    ''' </summary>
    Private m_previousThreads As New Dictionary(Of Threading.Thread, Threading.Thread)

    ' Drops finished threads and remembers which thread was started before t.
    Private Sub RecordOrder(ByVal t As Threading.Thread)
        ' Finished threads are pruned here, so the list that SaveRightNow joins stays short.
        m_threadPool.RemoveAll(Function(th) Not th.IsAlive)
        SyncLock m_previousThreads
            m_previousThreads(t) = m_lastThread
        End SyncLock
        m_lastThread = t
    End Sub

    ' Waits for the thread started before the current one, then takes the semaphore.
    Private Sub WaitForTurn()
        Dim previous As Threading.Thread = Nothing
        SyncLock m_previousThreads
            m_previousThreads.TryGetValue(Threading.Thread.CurrentThread, previous)
            m_previousThreads.Remove(Threading.Thread.CurrentThread)
        End SyncLock
        ' Joining the predecessor before taking the semaphore keeps enqueue order equal to call
        ' order. With the semaphore alone, waiting threads could acquire it in any order.
        If previous IsNot Nothing Then previous.Join()
        m_semaphore.WaitOne()
    End Sub

#Region "Changes within web pages' content"
    '----------------------------------------------------------------------------------------------
    Public Sub ChangeScrollBarsPositions(ByVal index As Integer, ByVal webView As EO.WebBrowser.WebView)
        ' Each change starts its own lowest-priority thread that only enqueues a task, so the
        ' caller never waits on the semaphore. Each thread waits for the one started before it.
        Dim t As New Threading.Thread(AddressOf ChangeScrollBarsPositionsThread)
        t.Priority = Threading.ThreadPriority.Lowest

        Dim param As New NewScrollBarsPositionsParam With {.index = index, .ScrollX = 0, .ScrollY = 0}

        ' Offsets are read on the calling thread; if scripts cannot run yet, 0,0 is recorded.
        If webView.CanEvalScript Then
            Dim scrollOffset As System.Drawing.Point = webView.GetScrollOffset()
            param.ScrollX = scrollOffset.X
            param.ScrollY = scrollOffset.Y
        End If

        ' Must come before Start; otherwise the new thread could look up its predecessor before it
        ' is recorded and then not wait for it.
        RecordOrder(t)
        t.Start(param)
        ' Every running thread is kept so that SaveRightNow can join it.
        m_threadPool.Add(t)
    End Sub

    Private Sub ChangeScrollBarsPositionsThread(ByVal param As NewScrollBarsPositionsParam)
        WaitForTurn()

        m_queue.Enqueue(New BrowserStateTaskChangeScrollBarsPositions(param))

        m_semaphore.Release()
    End Sub
    '----------------------------------------------------------------------------------------------
    Public Sub ChangeUrl(ByVal index As Integer, ByVal newUrl As String)
        Dim t As New Threading.Thread(AddressOf ChangeUrlThread)
        t.Priority = Threading.ThreadPriority.Lowest
        Dim param As New NewUrlParam With {.index = index, .newUrl = newUrl}
        RecordOrder(t)
        t.Start(param)
        m_threadPool.Add(t)
    End Sub

    Private Sub ChangeUrlThread(ByVal param As NewUrlParam)
        WaitForTurn()

        m_queue.Enqueue(New BrowserStateTaskChangeUrl(param))

        m_semaphore.Release()
    End Sub
    '----------------------------------------------------------------------------------------------
    Public Sub ChangeZoom(ByVal index As Integer, ByVal zoom As Double)
        Dim t As New Threading.Thread(AddressOf ChangeZoomThread)
        t.Priority = Threading.ThreadPriority.Lowest
        Dim param As New NewZoomParam With {.index = index, .zoom = zoom}
        RecordOrder(t)
        t.Start(param)
        m_threadPool.Add(t)
    End Sub

    Private Sub ChangeZoomThread(ByVal param As NewZoomParam)
        WaitForTurn()

        m_queue.Enqueue(New BrowserStateTaskChangeZoom(param))

        m_semaphore.Release()
    End Sub
#End Region

#Region "Page open / close"
    '----------------------------------------------------------------------------------------------
    Public Sub ClosePage(ByVal index As Integer)
        Dim t As New Threading.Thread(AddressOf ClosePageThread)
        t.Priority = Threading.ThreadPriority.Lowest
        RecordOrder(t)
        t.Start(index)
        m_threadPool.Add(t)
    End Sub

    Private Sub ClosePageThread(ByVal index As Integer)
        WaitForTurn()

        m_queue.Enqueue(New BrowserStateTaskClosePage(index))

        m_semaphore.Release()
    End Sub
    '----------------------------------------------------------------------------------------------
    Public Sub OpenPage()
        Dim t As New Threading.Thread(AddressOf OpenPageThread)
        t.Priority = Threading.ThreadPriority.Lowest

        RecordOrder(t)
        t.Start(Nothing)
        m_threadPool.Add(t)
    End Sub

    Private Sub OpenPageThread(ByVal param As Object)
        WaitForTurn()

        m_queue.Enqueue(New BrowserStateTaskOpenPage())

        m_semaphore.Release()
    End Sub
#End Region

#Region "Save"
    '----------------------------------------------------------------------------------------------
    Public Sub SaveDelayed()
        Dim t As New Threading.Thread(AddressOf SaveThread)
        t.Priority = Threading.ThreadPriority.Lowest
        RecordOrder(t)
        t.Start(Nothing)
        m_threadPool.Add(t)

    End Sub

    Public Sub SaveRightNow()
        For Each thread In m_threadPool
            thread.Join()
        Next

        ' Every tracked thread has finished by this point, so their tasks are already queued and
        ' are applied below before the write.
        m_semaphore.WaitOne()

        While m_queue.Count > 0
            Dim task As BrowserStateTask = m_queue.Dequeue()
            task.DoJob(m_saveParams)
        End While

        SaveChangesToDB()

        m_semaphore.Release()
    End Sub

    Private Sub SaveThread(ByVal param As Object)
        WaitForTurn()

        ' Applies at most ten tasks per call: with 25 queued, 10 run and 15 wait for a later save.
        ' This updates only the in-memory snapshot; the database write happens in SaveRightNow.
        Dim tasksCount As Integer = System.Math.Min(m_queue.Count, 10)

        If tasksCount > 0 Then
            While tasksCount > 0
                Dim task As BrowserStateTask = m_queue.Dequeue()
                task.DoJob(m_saveParams)
                tasksCount = tasksCount - 1
            End While
        End If

        m_semaphore.Release()
    End Sub

    Private Sub SaveChangesToDB()
        Dim groupIndex As Short = 0

        ' Exceptions are caught here, so SaveRightNow still reaches its semaphore release.
        Try
            Dim dbHandler As New DBHandler()
            ' Window geometry and state come from the current snapshot and are stored under the
            ' group name "Auto Save".
            Dim g As New SavedGroup(DateTime.Now, "Auto Save", m_saveParams.windowParams.top, m_saveParams.windowParams.left, m_saveParams.windowParams.width, m_saveParams.windowParams.height, m_saveParams.windowParams.windowState.ToString(), False)
            Dim ex As Exception = Nothing
            groupIndex = dbHandler.AutoSaveConfig(g, m_saveParams.tabs, ex)

        Catch ex As Exception

        End Try
    End Sub

    Public Sub UpdateWindowParams(ByVal windowParams As WindowParams)
        ' Minimized windows are ignored, so the stored geometry keeps the last non-minimized
        ' state.
        If windowParams.windowState <> System.Windows.WindowState.Minimized Then
            Dim needSaveWindowsParams As Boolean = True
            If needSaveWindowsParams Then

                Dim t As New Threading.Thread(AddressOf UpdateWindowParamsThread)
                t.Priority = Threading.ThreadPriority.Lowest
                RecordOrder(t)
                t.Start(windowParams)
                m_threadPool.Add(t)
            End If
        End If
    End Sub

    Private Sub UpdateWindowParamsThread(ByVal param As WindowParams)
        WaitForTurn()

        m_queue.Enqueue(New BrowserStateTaskWindowDimensions(param))

        m_semaphore.Release()
    End Sub

#End Region

End Class
