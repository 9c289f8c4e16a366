''' <summary>
''' Carries the outcome of a download to event handlers: whether it succeeded, whether it was
''' canceled and, optionally, which file it concerns. Release passes instances on unchanged through
''' its DownloadStarted, DownloadFinished and FileCompleted events. With the parameterless
''' constructor both flags stay False and FileName stays Nothing. All three values can still be set
''' after construction.
''' </summary>
Public Class DownloadEventArgs
    Inherits EventArgs

    Private _Success As Boolean
    Private _Canceled As Boolean
    Private _FileName As String


    Public Sub New()

    End Sub

    Public Sub New(ByVal success As Boolean, ByVal canceled As Boolean)
        _Success = success
        _Canceled = canceled
    End Sub

    Public Sub New(ByVal success As Boolean, ByVal canceled As Boolean, ByVal filename As String)
        _Success = success
        _Canceled = canceled
        _FileName = filename
    End Sub

    Public Property Success As Boolean
        Get
            Return _Success
        End Get
        Set(value As Boolean)
            _Success = value
        End Set
    End Property

    Public Property Canceled As Boolean
        Get
            Return _Canceled
        End Get
        Set(value As Boolean)
            _Canceled = value
        End Set
    End Property

    Public Property FileName As String
        Get
            Return _FileName
        End Get
        Set(value As String)
            _FileName = value
        End Set
    End Property
End Class
