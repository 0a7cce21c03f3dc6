Namespace Logbook

''' <summary>
''' Represents a person with an ID, first and last name and a Linked flag. Sorting uses the first
''' name only, while display joins both names.
''' </summary>
Public Class Buddy

    Implements IComparable

    Public Sub New()
        With Me
            .m_ID = -1
            .m_FirstName = ""
            .m_LastName = ""
            .m_Linked = False
        End With
    End Sub

    ''' <summary>
    ''' A single name is stored as FirstName with an empty LastName. Constructors that omit values
    ''' use ID -1 and Linked False.
    ''' </summary>
    Public Sub New(ByVal BuddyName As String)
        With Me
            .m_ID = -1
            .m_FirstName = BuddyName
            .m_LastName = ""
            .m_Linked = False
        End With
    End Sub

    Public Sub New(ByVal pID As Integer, ByVal BuddyName As String)
        With Me
            .m_ID = pID
            .m_FirstName = BuddyName
            .m_LastName = ""
            .m_Linked = False
        End With
    End Sub

    Public Sub New(ByVal pID As Integer, ByVal BuddyName As String, ByVal pLinked As Boolean)
        With Me
            .m_ID = pID
            .m_FirstName = BuddyName
            .m_LastName = ""
            .m_Linked = pLinked
        End With
    End Sub

    Public Sub New(ByVal pID As Integer, ByVal pFirstName As String, ByVal pLastName As String, ByVal pLinked As Boolean)
        With Me
            .m_ID = pID
            .m_FirstName = pFirstName
            .m_LastName = pLastName
            .m_Linked = pLinked
        End With
    End Sub

    Dim m_ID As Integer

    Property ID() As Integer
        Get
            Return Me.m_ID
        End Get
        Set(ByVal value As Integer)
            Me.m_ID = value
        End Set
    End Property

    Dim m_FirstName As String

    Property FirstName() As String
        Get
            Return Me.m_FirstName
        End Get
        Set(ByVal value As String)
            Me.m_FirstName = value
        End Set
    End Property

    Dim m_LastName As String

    Property LastName() As String
        Get
            Return Me.m_LastName
        End Get
        Set(ByVal value As String)
            Me.m_LastName = value
        End Set
    End Property

    Dim m_Linked As Boolean

    Property Linked() As Boolean
        Get
            Return Me.m_Linked
        End Get
        Set(ByVal value As Boolean)
            Me.m_Linked = value
        End Set
    End Property

    ''' <summary>
    ''' Compares FirstName alone with String.CompareTo, which is culture-sensitive. Buddies with
    ''' equal first names therefore rank equal regardless of LastName. Any other object type throws
    ''' ArgumentException.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        If TypeOf obj Is Buddy Then
            Dim _buddy As Buddy = CType(obj, Buddy)
            Return m_FirstName.CompareTo(_buddy.m_FirstName)
        Else
            Throw New ArgumentException("Object is not a Buddy")
        End If
    End Function

    Public Overrides Function ToString() As String
        Return BuddyToString(Me.m_FirstName, Me.m_LastName)
    End Function

    ''' <summary>
    ''' Joins the names with one space and drops whichever is empty: ("A", "B") gives "A B", ("",
    ''' "B") gives "B", and two empty names give "". Both arguments must be non-Nothing, since their
    ''' Length is read.
    ''' </summary>
    Public Shared Function BuddyToString(ByVal pFirstname As String, ByVal pLastname As String) As String
        If pFirstname.Length > 0 And pLastname.Length > 0 Then
            Return String.Concat(pFirstname, " ", pLastname)
        ElseIf pFirstname.Length > 0 And pLastname.Length = 0 Then
            Return pFirstname
        ElseIf pFirstname.Length = 0 And pLastname.Length > 0 Then
            Return pLastname
        Else
            Return ""
        End If
    End Function

End Class

End Namespace
