' Extends Location with latitude and longitude kept as raw strings; the coordinates are never
' parsed and play no part in ordering or equality, which stay with the inherited name and ID.
Namespace Logbook
Public Class Place
    Inherits Location

    ''' <summary>
    ''' No constructor sets these, so they stay Nothing until the properties are assigned.
    ''' </summary>
    Private m_Lat As String
    Private m_Lon As String

    Public Sub New()
        m_ID = -1
        m_LocationName = ""
        m_Linked = False
    End Sub

    Public Sub New(pLocationName As String)
        m_ID = -1
        m_LocationName = pLocationName
        m_Linked = False
    End Sub

    Public Sub New(pID As Integer, pLocationName As String, pLinked As Boolean)
        m_ID = pID
        m_LocationName = pLocationName
        m_Linked = pLinked
    End Sub

    Public Property Lat() As String
        Get
            Return m_Lat
        End Get
        Set(ByVal value As String)
            m_Lat = value
        End Set
    End Property

    Public Property Lon() As String
        Get
            Return m_Lon
        End Get
        Set(ByVal value As String)
            m_Lon = value
        End Set
    End Property

End Class
End Namespace
