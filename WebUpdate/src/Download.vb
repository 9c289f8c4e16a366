' Downloads the files of a DownloadFileList one after another on a single background thread and
' reports through four events. Start raises Started on the calling thread, captures that thread's
' SynchronizationContext and starts Load. Load first asks the server for every file's size to get
' a total, then streams each URL into the file's LocalPath, posting ProgressChanged per block and
' FileCompleted per file through the captured context. Cancel only sets a flag that Load checks
' between blocks, and Finished is posted last whether Load succeeds, fails or is canceled.
Imports System.IO
Imports System.Net
Imports System.Threading

''' <summary>
''' Loads a list of files one after the other on a background thread. The events are raised on the
''' thread that called Start, so their handlers may set controls.
''' </summary>
Public Class Download

    Public Event Started(sender As Object, e As DownloadEventArgs)
    Public Event ProgressChanged(sender As Object, e As DownloadProgressEventArgs)
    Public Event FileCompleted(sender As Object, e As DownloadEventArgs)
    Public Event Finished(sender As Object, e As DownloadEventArgs)

    ''' <summary>
    ''' The list object is shared with the caller, so files added after DownloadDirectory was set
    ''' keep whatever LocalPath they already had.
    ''' </summary>
    Private _Files As DownloadFileList
    Private _DownloadDirectory As String = ""
    ''' <summary>
    ''' Written by the worker thread in Load; a read while the sizes are still being summed sees 0
    ''' or a partial sum.
    ''' </summary>
    Private _Size As Long
    ''' <summary>
    ''' Set by Start and cleared only in the posted Finished callback, so it reads True until the
    ''' Finished handlers run.
    ''' </summary>
    Private _IsBusy As Boolean
    ''' <summary>
    ''' Written by Cancel on the caller's thread and read by Load on the worker thread, with no
    ''' lock.
    ''' </summary>
    Private _Canceled As Boolean
    Private _Context As SynchronizationContext

    Public Sub New(ByVal files As DownloadFileList)
        _Files = files
    End Sub

    Public ReadOnly Property Files As DownloadFileList
        Get
            Return _Files
        End Get
    End Property

    ''' <summary>
    ''' Setting it gives every file the local path folder + file name.
    ''' </summary>
    Public Property DownloadDirectory As String
        Get
            Return _DownloadDirectory
        End Get
        Set(value As String)
            _DownloadDirectory = value
            For Each df As DownloadFile In _Files
                ' For example, a file whose FileName is setup.exe gets the path folder\setup.exe.
                df.LocalPath = Path.Combine(value, df.FileName)
            Next
        End Set
    End Property

    ''' <summary>
    ''' Total bytes of all files, as the server gave them when the download started.
    ''' </summary>
    Public ReadOnly Property Size As Long
        Get
            Return _Size
        End Get
    End Property

    Public ReadOnly Property IsBusy As Boolean
        Get
            Return _IsBusy
        End Get
    End Property

    Public Sub Start()
        ' Reset so that a Start after a Cancel downloads again.
        _Canceled = False
        _IsBusy = True
        ' On a thread with no current context, the default SynchronizationContext is used, and its
        ' Post runs callbacks on thread-pool threads, not on the caller's thread.
        _Context = If(SynchronizationContext.Current, New SynchronizationContext)
        ' Raised synchronously before the worker exists, so its handlers finish before any
        ' download work begins.
        RaiseEvent Started(Me, New DownloadEventArgs)
        Dim worker As New Thread(AddressOf Load)
        ' A background thread does not keep the process alive, so closing the program ends a
        ' download in progress.
        worker.IsBackground = True
        worker.Start()
    End Sub

    ''' <summary>
    ''' Stops after the block being read; Finished then reports canceled.
    ''' </summary>
    Public Sub Cancel()
        ' The worker is not interrupted; a GetResponse or Read that is waiting must return before
        ' the flag is seen.
        _Canceled = True
    End Sub

    ''' <summary>
    ''' Deletes the download folder with everything in it, loaded or partly loaded.
    ''' </summary>
    Public Sub DeleteDownloadDirectory(ByVal showErrors As Boolean)
        Try
            If Directory.Exists(_DownloadDirectory) Then
                ' Recursive delete; it throws if any file in the folder is still open, for example
                ' the one Load is writing.
                Directory.Delete(_DownloadDirectory, True)
            End If
        Catch ex As Exception
            If showErrors Then
                ' Without showErrors, a failure is dropped silently.
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End If
        End Try
    End Sub

    Private Sub Load()
        Dim success As Boolean = True
        Dim received As Long = 0
        Dim startTime As DateTime = Now
        Try
            _Size = 0
            For Each df As DownloadFile In _Files
                ' Each file costs one server query before any data moves; an unknown size (-1)
                ' counts as 0, so the total covers only known sizes and the overall percent is
                ' capped by Percent.
                _Size += Math.Max(df.FileSize(True), 0)
            Next
            Dim buffer(8191) As Byte
            For Each df As DownloadFile In _Files
                Dim request As WebRequest = WebRequest.Create(df.URL)
                request.Proxy = WebRequest.GetSystemWebProxy()
                request.Proxy.Credentials = CredentialCache.DefaultCredentials
                ' FileMode.Create overwrites an existing file; Using closes all three streams on
                ' error or cancel, and a partly written file stays on disk.
                Using response As WebResponse = request.GetResponse(), input As Stream = response.GetResponseStream(), output As New FileStream(df.LocalPath, FileMode.Create)
                    Dim fileReceived As Long = 0
                    Dim count As Integer = input.Read(buffer, 0, buffer.Length)
                    ' The loop ends when Read returns 0 at the end of the stream, or on cancel;
                    ' And is not short-circuited, so both sides are always evaluated.
                    Do While count > 0 And Not _Canceled
                        output.Write(buffer, 0, count)
                        fileReceived += count
                        received += count
                        ' A new args object for each block is captured by the lambda, so every
                        ' posted event keeps its own values; the file percent is 0 when
                        ' ContentLength is -1.
                        Dim e As New DownloadProgressEventArgs(Percent(received, _Size), Percent(fileReceived, response.ContentLength), df.FileName)
                        e.BytesReceived = received
                        ' Bytes per second since Load began, for example 819200 bytes after 2 s
                        ' gives 409600; the 0.001 s floor avoids division by zero.
                        e.Speed = CLng(received / Math.Max(Now.Subtract(startTime).TotalSeconds, 0.001))
                        ' Post returns at once, so the worker never waits for handlers, and events
                        ' can queue up behind a slow UI thread.
                        _Context.Post(Sub(state) RaiseEvent ProgressChanged(Me, e), Nothing)
                        count = input.Read(buffer, 0, buffer.Length)
                    Loop
                End Using
                ' A canceled file gets no FileCompleted.
                If _Canceled Then
                    Exit For
                End If
                Dim completed As New DownloadEventArgs(True, False, df.FileName)
                _Context.Post(Sub(state) RaiseEvent FileCompleted(Me, completed), Nothing)
            Next
        Catch ex As Exception
            ' Any failure, whether network, HTTP or file, ends the whole run; later files are
            ' skipped and no error detail is kept.
            success = False
        End Try
        ' Cancel gives (False, True); an exception without cancel gives (False, False).
        Dim result As New DownloadEventArgs(success And Not _Canceled, _Canceled)
        _Context.Post(Sub(state)
                          ' Cleared on the context's thread just before Finished, so a Finished
                          ' handler already sees IsBusy False.
                          _IsBusy = False
                          RaiseEvent Finished(Me, result)
                      End Sub, Nothing)
    End Sub

    Private Shared Function Percent(ByVal part As Long, ByVal total As Long) As Integer
        If total <= 0 Then
            Return 0
        End If
        ' Integer percent, for example 3145728 of 12582912 bytes gives 25; Long arithmetic keeps
        ' part * 100 from overflowing, and a part above the total is capped at 100.
        Return CInt(Math.Min(part * 100 \ total, 100))
    End Function

End Class
