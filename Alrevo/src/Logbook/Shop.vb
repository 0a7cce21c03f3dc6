' Holds a shop's ID, name and type. Unlike Location, shops sort by ID rather than by name, and
' Equals and the = and <> operators also use only the ID. ToString shows the name alone, and an
' overload can append the type in parentheses.
Imports Alrevo.Tools, System.Data, Alrevo.Converter
Namespace Logbook
Public Class Shop
    Implements IComparable
    Implements IEquatable(Of Shop)

    Private m_ID As Integer
    Private m_ShopName As String
    Private m_ShopType As String

    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal value As Integer)
            m_ID = value
        End Set
    End Property

    Public Property ShopName() As String
        Get
            Return m_ShopName
        End Get
        Set(ByVal value As String)
            m_ShopName = value
        End Set
    End Property

    Public Property ShopType() As String
        Get
            Return m_ShopType
        End Get
        Set(ByVal value As String)
            m_ShopType = value
        End Set
    End Property

    ''' <summary>
    ''' Leaves ID at the Integer default of 0 and sets both strings to "" so that the ToString
    ''' overloads never receive Nothing.
    ''' </summary>
    Public Sub New()
        m_ShopName = ""
        m_ShopType = ""
    End Sub

    Public Sub New(pID As Integer, pShopName As String)
        m_ID = pID
        m_ShopName = pShopName
        m_ShopType = ""
    End Sub

    Public Sub New(pID As Integer, pShopName As String, pShopType As String)
        m_ID = pID
        m_ShopName = pShopName
        m_ShopType = pShopType
    End Sub

    ''' <summary>
    ''' A shop with ID 2 sorts before one with ID 10 whatever their names; a non-Shop argument,
    ''' Nothing included, throws ArgumentException.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        If TypeOf obj Is Shop Then
            Dim Shop As Shop = CType(obj, Shop)
            Return m_ID.CompareTo(Shop.m_ID)
        End If
        Throw New ArgumentException("Object is not a Shop")
    End Function

    ''' <summary>
    ''' Equality ignores name and type: two shops with the same ID are equal.
    ''' </summary>
    Public Overloads Function Equals(other As Shop) As Boolean Implements System.IEquatable(Of Shop).Equals
        If (m_ID = other.ID) Then
            Equals = True
        Else
            Equals = False
        End If
    End Function

    ''' <summary>
    ''' Nothing and other types go to Object.Equals, giving reference equality and therefore False.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing Then
            Return MyBase.Equals(obj)
        End If
        If Not TypeOf obj Is Shop Then
            Return MyBase.Equals(obj)
        End If
        Return Me.Equals(CType(obj, Shop))
    End Function

    Public Shared Operator =(Shop1 As Shop, Shop2 As Shop) As Boolean
        Return Shop1.Equals(Shop2)
    End Operator

    Public Shared Operator <>(Shop1 As Shop, Shop2 As Shop) As Boolean
        Return Not Shop1.Equals(Shop2)
    End Operator

    ''' <summary>
    ''' Parameterless ToString delegates to the overload with False, so lists show the bare name.
    ''' </summary>
    Public Overloads Overrides Function ToString() As String
        Return ToString(False)
    End Function

    Public Overloads Function ToString(WithType As Boolean) As String
        If WithType Then
            ' A shop named "Reef" with type "Retail" gives "Reef (Retail)"; an empty type still
            ' yields the parentheses, as in "Reef ()".
            Return String.Format("{0} ({1})", m_ShopName, m_ShopType)
        Else
            Return m_ShopName
        End If
    End Function

End Class
End Namespace
