' Holds a dive type's ID, name and sort position, orders instances by that position and displays
' them by name. A shared helper turns a comma-separated list of IDs into a comma-separated list of
' names by looking each one up in a dictionary keyed by ID.
Imports Alrevo.Converter, Alrevo.Reporting
Namespace Logbook
Public Class DiveType
    Implements IComparable

    Private m_ID As Integer
    Private m_DiveTypeName As String
    Private m_SortOrder As Integer

    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal value As Integer)
            m_ID = value
        End Set
    End Property

    Public Property DiveTypeName() As String
        Get
            Return m_DiveTypeName
        End Get
        Set(ByVal value As String)
            m_DiveTypeName = value
        End Set
    End Property

    Public Property SortOrder() As Integer
        Get
            Return m_SortOrder
        End Get
        Set(ByVal value As Integer)
            m_SortOrder = value
        End Set
    End Property

    Sub New()
        m_ID = 0
        m_DiveTypeName = ""
        m_SortOrder = 0
    End Sub

    Sub New(pID As Integer, pDiveTypeName As String, pSortOrder As Integer)
        m_ID = pID
        m_DiveTypeName = pDiveTypeName
        m_SortOrder = pSortOrder
    End Sub

    ''' <summary>
    ''' Orders by SortOrder only, so ID and name play no part in sorting; any argument that is not a
    ''' DiveType, Nothing included, throws ArgumentException.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        If TypeOf obj Is DiveType Then
            Dim DT2 As DiveType = CType(obj, DiveType)
            Return m_SortOrder.CompareTo(DT2.m_SortOrder)
        End If
        Throw New ArgumentException("Object is not a DiveType")
    End Function

    Public Overrides Function ToString() As String
        Return m_DiveTypeName
    End Function

    ''' <summary>
    ''' Names keep the input order and repeat for duplicate IDs; with "3,x,9" and only ID 3 ("Boat")
    ''' in the dictionary the result is "Boat", because "x" fails IsNumeric and 9 has no entry, and
    ''' an empty input yields "".
    ''' </summary>
    Public Shared Function GetDiveTypeString(DiveTypeDict As Dictionary(Of Integer, DiveType), DiveTypeIDs As String) As String
        Dim List() As String = DiveTypeIDs.Split(",")
        Dim retVal As String = ""
        For Each DiveTypeID In List
            If IsNumeric(DiveTypeID) Then
                ' Each numeric piece is a string and is converted implicitly to the Integer key
                ' for both the lookup and the indexer.
                If DiveTypeDict.ContainsKey(DiveTypeID) Then
                    retVal &= DiveTypeDict(DiveTypeID).ToString() & ","
                End If
            End If
        Next
        ' Drops the trailing comma that follows the last name; when nothing matched, retVal is
        ' already "".
        Return retVal.TrimEnd(",")
    End Function

End Class
End Namespace
