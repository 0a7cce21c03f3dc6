' Read-only contract for a download's results: computer name, dive list, dive count and skip flag.
Namespace Download
Public Interface IDownloader

    ReadOnly Property DiveComputerName As String
    ReadOnly Property DiveList As List(Of Logbook.Dive)
    ReadOnly Property DivesDownloaded As Integer
    ReadOnly Property SkipComputerInfo As Boolean

End Interface
End Namespace
