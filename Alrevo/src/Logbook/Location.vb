' Base for named locations such as City, Country and Place, holding an ID, a name and a Linked
' flag in protected fields that subclasses set directly. Sorting uses the name, while Equals and
' the = and <> operators compare only the ID. As a result, two objects with different names but
' the same ID are equal, and so are instances of different subclasses that share an ID.
Namespace Logbook
Public Class Location
    Implements IComparable
    Implements IEquatable(Of Location)

    Protected m_ID As Integer
    Protected m_LocationName As String
    ''' <summary>
    ''' Linked is only stored and exposed here; none of the code shown reads it.
    ''' </summary>
    Protected m_Linked As Boolean

    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal value As Integer)
            m_ID = value
        End Set
    End Property

    Public Property LocationName() As String
        Get
            Return m_LocationName
        End Get
        Set(ByVal value As String)
            m_LocationName = value
        End Set
    End Property

    Public Property Linked() As Boolean
        Get
            Return m_Linked
        End Get
        Set(ByVal value As Boolean)
            m_Linked = value
        End Set
    End Property

    ''' <summary>
    ''' Starts with ID -1 and an empty name rather than Nothing, so ToString and CompareTo receive a
    ''' string.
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

    Public Overrides Function ToString() As String
        Return m_LocationName
    End Function

    ''' <summary>
    ''' Orders by name using culture-aware String.CompareTo; a non-Location argument, Nothing
    ''' included, throws ArgumentException.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        If TypeOf obj Is Location Then
            Dim Location As Location = CType(obj, Location)
            Return m_LocationName.CompareTo(Location.m_LocationName)
        End If
        Throw New ArgumentException("Object is not a Location")
    End Function

    ''' <summary>
    ''' Compares IDs only, so two newly built locations both holding -1 are equal even when their
    ''' names differ.
    ''' </summary>
    Public Overloads Function Equals(other As Location) As Boolean Implements System.IEquatable(Of Location).Equals
        If (m_ID = other.ID) Then
            Equals = True
        Else
            Equals = False
        End If
    End Function

    ''' <summary>
    ''' Nothing and non-Location objects fall through to Object.Equals, which uses reference
    ''' identity and so returns False for them.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing Then
            Return MyBase.Equals(obj)
        End If
        If Not TypeOf obj Is Location Then
            Return MyBase.Equals(obj)
        End If
        Return Me.Equals(CType(obj, Location))
    End Function

    ''' <summary>
    ''' Both operators delegate to the left operand's Equals(Location), so they follow the same
    ''' ID-only rule.
    ''' </summary>
    Public Shared Operator =(Location1 As Location, Location2 As Location) As Boolean
        Return Location1.Equals(Location2)
    End Operator

    Public Shared Operator <>(Location1 As Location, Location2 As Location) As Boolean
        Return Not Location1.Equals(Location2)
    End Operator
End Class
End Namespace
