' Holds a trip's ID and name; it orders and tests equality by ID only and displays itself by name.
Namespace Logbook
Public Class Trip
    Implements IComparable
    Implements IEquatable(Of Trip)
    Private m_ID As Integer
    Private m_TripName As String

    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal value As Integer)
            m_ID = value
        End Set
    End Property

    Public Property TripName() As String
        Get
            Return m_TripName
        End Get
        Set(ByVal value As String)
            m_TripName = value
        End Set
    End Property

    ''' <summary>
    ''' Leaves ID at 0, unlike Location's -1, so two trips built with this constructor are equal to
    ''' each other.
    ''' </summary>
    Public Sub New()
        m_TripName = ""
    End Sub

    Public Sub New(pID As Integer, pTripName As String)
        m_ID = pID
        m_TripName = pTripName
    End Sub


    ''' <summary>
    ''' Sorting follows ID, so a sorted list is in ID order rather than alphabetical; a non-Trip
    ''' argument, Nothing included, throws ArgumentException.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        If TypeOf obj Is Trip Then
            Dim Trip As Trip = CType(obj, Trip)
            Return m_ID.CompareTo(Trip.m_ID)
        End If
        Throw New ArgumentException("Object is not a Trip")
    End Function

    ''' <summary>
    ''' Trips with the same ID are equal even when their names differ.
    ''' </summary>
    Public Overloads Function Equals(other As Trip) As Boolean Implements System.IEquatable(Of Trip).Equals
        If (m_ID = other.ID) Then
            Equals = True
        Else
            Equals = False
        End If
    End Function

    ''' <summary>
    ''' Nothing and non-Trip objects fall back to Object.Equals, which is reference equality.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing Then
            Return MyBase.Equals(obj)
        End If
        If Not TypeOf obj Is Trip Then
            Return MyBase.Equals(obj)
        End If
        Return Me.Equals(CType(obj, Trip))
    End Function

    ''' <summary>
    ''' The operators call the left operand's Equals(Trip), so they carry the same ID-only rule.
    ''' </summary>
    Public Shared Operator =(Trip1 As Trip, Trip2 As Trip) As Boolean
        Return Trip1.Equals(Trip2)
    End Operator

    Public Shared Operator <>(Trip1 As Trip, Trip2 As Trip) As Boolean
        Return Not Trip1.Equals(Trip2)
    End Operator

    Public Overloads Overrides Function ToString() As String
        Return m_TripName
    End Function

End Class
End Namespace
