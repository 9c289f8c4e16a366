''' <summary>
''' Carries progress data for ProgressChanged handlers: the overall Progress, the current file's
''' FileProgress, the file name, and also BytesReceived and Speed. The three-argument constructor
''' fills only the first three values, so BytesReceived and Speed stay 0 until they are set through
''' their properties. No range is enforced on any value, so whatever the sender stores reaches the
''' handler as it is. Release forwards each instance through its own ProgressChanged event.
''' </summary>
Public Class DownloadProgressEventArgs
    Inherits EventArgs


    Private _FileName As String

    Private _BytesReceived As Long
    Private _Progress As Integer
    Private _FileProgress As Integer
    Private _Speed As Long

    Public Sub New()

    End Sub

    Public Sub New(ByVal fullprogress As Integer, ByVal currfileprogress As Integer, ByVal filename As String)
        _Progress = fullprogress
        _FileProgress = currfileprogress
        _FileName = filename
    End Sub

    Public Property FileName As String
        Get
            Return _FileName
        End Get
        Set(value As String)
            _FileName = value
        End Set
    End Property

    Public Property BytesReceived As Long
        Get
            Return _BytesReceived
        End Get
        Set(value As Long)
            _BytesReceived = value
        End Set
    End Property

    Public Property Progress As Integer
        Get
            Return _Progress
        End Get
        Set(value As Integer)
            _Progress = value
        End Set
    End Property

    Public Property FileProgress As Integer
        Get
            Return _FileProgress
        End Get
        Set(value As Integer)
            _FileProgress = value
        End Set
    End Property

    Public Property Speed As Long
        Get
            Return _Speed
        End Get
        Set(value As Long)
            _Speed = value
        End Set
    End Property
End Class
