' Holds an ordered list of Buddy objects and converts between that list and delimited text. Names
' are split and joined on Seperator, which defaults to ", ", while linked buddy IDs are always
' joined with a bare ",". The ID string drives Linked, Equals and the equality operators, but
' CompareTo orders groups by their name text, so sorting and equality use different keys. Changing
' Seperator after construction affects only later splits and joins.
#Region "Imports"
Imports System.ComponentModel

#End Region

Namespace Logbook

    Public Class BuddyGroup
        Implements IComparable, IEquatable(Of BuddyGroup)

#Region "Variables & Properties"
        Private m_Seperator As String
        Public Property Seperator() As String
            Get
                Return m_Seperator
            End Get
            Set(ByVal value As String)
                m_Seperator = value
            End Set
        End Property

        ''' <summary>
        ''' Must not be Nothing, since the Add methods, ToString and ToIDString use it directly; the
        ''' Buddies property hands out this same list, so callers' edits change the group.
        ''' </summary>
        Private m_Buddies As List(Of Buddy)
        Public Property Buddies() As List(Of Buddy)
            Get
                Return m_Buddies
            End Get
            Set(ByVal value As List(Of Buddy))
                m_Buddies = value
            End Set
        End Property

        ''' <summary>
        ''' True when at least one buddy is linked, because ToIDString collects only linked IDs; an
        ''' empty group gives False.
        ''' </summary>
        Public ReadOnly Property Linked() As Boolean
            Get
                If ToIDString().Length > 0 Then
                    Return True
                End If
                Return False
            End Get
        End Property
#End Region

#Region "Constructors"
        Public Sub New()
            m_Buddies = New List(Of Buddy)
            m_Seperator = ", "
        End Sub

        Public Sub New(ByVal pBuddyNames As String)
            m_Buddies = New List(Of Buddy)
            m_Seperator = ", "
            AddBuddyString(pBuddyNames)
        End Sub

        Public Sub New(ByVal pBuddyNames As String, ByVal pBuddyIDs As String)
            m_Buddies = New List(Of Buddy)
            m_Seperator = ", "
            AddBuddyString(pBuddyNames, pBuddyIDs)
        End Sub

        Public Sub New(ByVal pBuddy As Buddy)
            m_Buddies = New List(Of Buddy)
            m_Seperator = ", "
            m_Buddies.Add(pBuddy)
        End Sub

        ''' <summary>
        ''' AddRange copies the elements into a new list, so later adds or removes on pBuddies do
        ''' not reach this group, though the Buddy objects themselves are shared.
        ''' </summary>
        Public Sub New(ByVal pBuddies As List(Of Buddy))
            m_Buddies = New List(Of Buddy)
            m_Seperator = ", "
            m_Buddies.AddRange(pBuddies)
        End Sub

#End Region

#Region "Methods"
        Public Sub AddBuddyString(ByVal strBuddies As String)
            ' Splitting uses the whole Seperator, so with ", " the text "Ann,Bob" stays one name.
            ' An empty string still yields one buddy with an empty name, since Split returns a
            ' single empty element.
            Dim bGBuddy() As String = Split(strBuddies, m_Seperator)

            For iGBud As Integer = 0 To UBound(bGBuddy)
                m_Buddies.Add(New Buddy(bGBuddy(iGBud)))
            Next
        End Sub

        Public Sub AddBuddyString(ByVal strBuddies As String, ByVal strIDs As String)
            Dim bGBuddy() As String = Split(strBuddies, m_Seperator)
            Dim bGBuddyID() As String = Split(strIDs, ",")
            ' Counts must match one to one, or the whole call adds nothing; so does an empty ID
            ' string. IDs are split on a bare "," while names use Seperator, so "Ann, Bob" with
            ' "3,7" gives Ann=3 and Bob=7. CInt throws on a non-numeric ID.
            If bGBuddy.Length = bGBuddyID.Length AndAlso strIDs <> "" Then
                For iGBud As Integer = 0 To UBound(bGBuddy)
                    m_Buddies.Add(New Buddy(CInt(bGBuddyID(iGBud)), bGBuddy(iGBud), True))
                Next
            End If
        End Sub

        ''' <summary>
        ''' Appends Seperator after every buddy, then cuts the last one off; an empty group gives
        ''' "".
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim strBuddy As String = ""
            For Each bBud As Buddy In m_Buddies
                strBuddy &= bBud.ToString & m_Seperator
            Next
            If strBuddy.EndsWith(m_Seperator) Then
                strBuddy = strBuddy.Substring(0, strBuddy.Length - m_Seperator.Length)
            End If
            Return strBuddy
        End Function

        ''' <summary>
        ''' Only linked buddies contribute, so buddies linked as 3, unlinked, and linked as 7 give
        ''' "3,7".
        ''' </summary>
        Public Function ToIDString() As String
            Dim strBuddyID As String = ""
            For Each bBud As Buddy In m_Buddies
                If bBud.Linked Then strBuddyID &= bBud.ID.ToString & ","
            Next
            If strBuddyID.EndsWith(",") Then
                strBuddyID = strBuddyID.Substring(0, strBuddyID.Length - 1)
            End If
            Return strBuddyID
        End Function
#End Region

#Region "Shared Functions"
        ''' <summary>
        ''' Always joins with ", " whatever Seperator is set to. The trailing space is trimmed, then
        ''' commas from both ends, so {"Ann","Bob"} becomes "Ann, Bob, ", then "Ann, Bob," and
        ''' finally "Ann, Bob". An empty array gives "".
        ''' </summary>
        Public Shared Function BuddyGroupToString(ByVal Group() As String) As String
            Dim retVal As String = ""
            For i As Integer = 0 To Group.Length - 1
                retVal &= Group(i) & ", "
            Next
            Return retVal.TrimEnd(" "c).Trim(","c)
        End Function

        ''' <summary>
        ''' Same joining and trimming as the array overload, using each Buddy's ToString.
        ''' </summary>
        Public Shared Function BuddyGroupToString(ByVal Group As List(Of Buddy)) As String
            Dim retVal As String = ""
            For Each bGBuddy As Buddy In Group
                retVal &= bGBuddy.ToString & ", "
            Next
            Return retVal.TrimEnd(" "c).Trim(","c)
        End Function
#End Region

#Region "IComparable Functions"
        ''' <summary>
        ''' Compares the name strings, so groups that sort as equal can still differ by Equals, and
        ''' the reverse. Nothing is not a BuddyGroup here and so throws ArgumentException.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
            If TypeOf obj Is BuddyGroup Then
                Dim b As BuddyGroup = CType(obj, BuddyGroup)
                Return ToString.CompareTo(b.ToString)
            End If
            Throw New ArgumentException("Object is not a BuddyGroup")
        End Function
#End Region

#Region "IEquatable Functions"
        Public Overloads Function Equals(ByVal other As BuddyGroup) As Boolean Implements System.IEquatable(Of BuddyGroup).Equals
            ' Only linked IDs are compared, in list order, so unlinked buddies are ignored. Two
            ' groups with no linked buddies are equal, and "3,7" differs from "7,3". No group
            ' equals Nothing.
            If other IsNot Nothing AndAlso ToIDString() = other.ToIDString() Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Nothing and objects of other types fall back to the reference check, which gives False
        ''' for both.
        ''' </summary>
        Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
            If obj Is Nothing Then
                Return MyBase.Equals(obj)
            End If

            If Not TypeOf obj Is BuddyGroup Then
                Return MyBase.Equals(obj)
            End If

            Return Me.Equals(CType(obj, BuddyGroup))
        End Function

        ''' <summary>
        ''' Object.Equals returns True when both are Nothing and False when only one is; otherwise
        ''' it routes through Equals(Object) to the ID comparison.
        ''' </summary>
        Public Overloads Shared Operator =(ByVal BuddyGroup1 As BuddyGroup, ByVal BuddyGroup2 As BuddyGroup) As Boolean
            Return Object.Equals(BuddyGroup1, BuddyGroup2)
        End Operator

        Public Overloads Shared Operator <>(ByVal BuddyGroup1 As BuddyGroup, ByVal BuddyGroup2 As BuddyGroup) As Boolean
            Return Not Object.Equals(BuddyGroup1, BuddyGroup2)
        End Operator
#End Region

    End Class

End Namespace
