''' <summary>
''' Event data holding an update-search outcome and a Release; the result constructor leaves Release
''' unset.
''' </summary>
Public Class UpdateEventArgs
    Inherits EventArgs

    Public Sub New()
    End Sub
    Public Sub New(ByVal result As UpdateSearchResult)
        _SearchResult = result
    End Sub
    Public Property Release() As Release

    Public Property SearchResult() As UpdateSearchResult

End Class
