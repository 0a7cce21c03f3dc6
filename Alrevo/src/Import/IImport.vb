' Contract for an importer that is set up through read/write properties and then run through its
' five methods. The settings name one or several source files, a database password, whether dives
' go to a list or a table, which IDs to update, the last dive number, whether to keep dive
' numbers, and a separator for splitting locations. Read-only members expose the preview, logbook
' and dive lists with their counts and a default path.
Imports System.Collections.Generic
Imports System.Data

Namespace Import
Public Interface IImport

#Region "vars/const/enums"

    Property ImportFile As String
    Property ImportFiles As String()
    Property DBPassword As String
    Property ImportAll As Boolean
    Property AddToList As Boolean
    Property AddToTable As Boolean
    Property UpdateDives As Boolean
    Property UpdateIDs As List(Of Integer)
    Property DiveTable As DataTable
    Property LastDiveNumber As Integer
    Property PreviewListSel As ArrayList
    Property KeepDiveNumbers As Boolean
    Property SplitLocation As Boolean
    Property SplitSeperator As String

#End Region

#Region "Properties"

    ReadOnly Property PreviewList As ArrayList
    ReadOnly Property LogbookList As List(Of ImportBase.ImportLogbook)
    ReadOnly Property DiveList As List(Of Logbook.Dive)
    ReadOnly Property CountPreview As Integer
    ReadOnly Property CountDivelist As Integer
    ReadOnly Property DefaultPath As String

#End Region

#Region "Methods"

    Sub CreatePreview()
    Sub Import()
    Sub ClearPreview()
    Sub ClearDives()
    Sub ClearAll()

#End Region

End Interface
End Namespace
