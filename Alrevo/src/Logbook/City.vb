' City is a Location subtype with no members of its own; its constructors set the inherited
' protected fields, so display, name ordering and ID-based equality all come from Location.
Namespace Logbook
Public Class City
    Inherits Location
    ''' <summary>
    ''' Leaves ID at -1 and the name empty, the same starting state as Location's parameterless
    ''' constructor.
    ''' </summary>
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
End Class
End Namespace
