''' <summary>
''' The files of a release.
''' </summary>
<Serializable()>
Public Class DownloadFileList
    Inherits List(Of DownloadFile)

    ''' <summary>
    ''' The sum of the stored sizes; the server is not asked.
    ''' </summary>
    Public ReadOnly Property DownloadSize As Int64
        Get
            Dim size As Int64 = 0
            For Each df As DownloadFile In Me
                size += df.FileSize(False)
            Next
            Return size
        End Get
    End Property

End Class
