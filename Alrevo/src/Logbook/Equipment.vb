' Describes one equipment item with purchase, revision, warranty, price and weight data, where
' unknown dates and amounts are Nullable rather than sentinel values. Items sort and display by
' their Item name, and a shared helper maps comma-separated equipment IDs to item names through a
' dictionary. A second shared helper reads a warning period in days from the settings and asks the
' database whether any Equipment row has a DateRN within that many days of now.
Imports Alrevo.Tools, Alrevo.Reporting, Alrevo.Converter, System.Text.RegularExpressions
Namespace Logbook
Public Class Equipment
    Implements IComparable

    Private m_ID As Integer
    Private m_Item As String
    Private m_Manufacturer As String
    Private m_Serial As String
    ''' <summary>
    ''' Nothing means no date recorded; the three dates are stored independently, and nothing here
    ''' keeps them in any order relative to each other.
    ''' </summary>
    Private m_DatePurchase As Nullable(Of DateTime)
    Private m_DateRevisionLast As Nullable(Of DateTime)
    Private m_DateRevisionNext As Nullable(Of DateTime)
    Private m_Warranty As String
    Private m_Shop As String
    ''' <summary>
    ''' Price and Weight are Nullable, so a missing value stays distinct from zero.
    ''' </summary>
    Private m_Price As Nullable(Of Single)
    Private m_PhotoPath As String
    Private m_Comments As String
    Private m_Weight As Nullable(Of Double)
    ''' <summary>
    ''' Defaults to False because no constructor sets it.
    ''' </summary>
    Private m_Inactive As Boolean

    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal value As Integer)
            m_ID = value
        End Set
    End Property

    Public Property Item() As String
        Get
            Return m_Item
        End Get
        Set(ByVal value As String)
            m_Item = value
        End Set
    End Property

    Public Property Manufacturer() As String
        Get
            Return m_Manufacturer
        End Get
        Set(ByVal value As String)
            m_Manufacturer = value
        End Set
    End Property

    Public Property Serial() As String
        Get
            Return m_Serial
        End Get
        Set(ByVal value As String)
            m_Serial = value
        End Set
    End Property

    Public Property DatePurchase() As Nullable(Of DateTime)
        Get
            Return m_DatePurchase
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            m_DatePurchase = value
        End Set
    End Property

    Public Property DateRevisionLast() As Nullable(Of DateTime)
        Get
            Return m_DateRevisionLast
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            m_DateRevisionLast = value
        End Set
    End Property

    Public Property DateRevisionNext() As Nullable(Of DateTime)
        Get
            Return m_DateRevisionNext
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            m_DateRevisionNext = value
        End Set
    End Property

    Public Property Warranty() As String
        Get
            Return m_Warranty
        End Get
        Set(ByVal value As String)
            m_Warranty = value
        End Set
    End Property

    Public Property Shop() As String
        Get
            Return m_Shop
        End Get
        Set(ByVal value As String)
            m_Shop = value
        End Set
    End Property

    Public Property Price() As Nullable(Of Single)
        Get
            Return m_Price
        End Get
        Set(ByVal value As Nullable(Of Single))
            m_Price = value
        End Set
    End Property

    Public Property PhotoPath() As String
        Get
            Return m_PhotoPath
        End Get
        Set(ByVal value As String)
            m_PhotoPath = value
        End Set
    End Property

    Public Property Comments() As String
        Get
            Return m_Comments
        End Get
        Set(ByVal value As String)
            m_Comments = value
        End Set
    End Property

    Public Property Weight() As Nullable(Of Double)
        Get
            Return m_Weight
        End Get
        Set(ByVal value As Nullable(Of Double))
            m_Weight = value
        End Set
    End Property

    Public Property Inactive() As Boolean
        Get
            Return m_Inactive
        End Get
        Set(ByVal value As Boolean)
            m_Inactive = value
        End Set
    End Property

    ''' <summary>
    ''' Constructors that take no ID set it to -1; every field not passed in stays at its default,
    ''' Nothing for the strings and Nullable values.
    ''' </summary>
    Sub New()
        m_ID = -1
    End Sub

    Sub New(pItem As String)
        m_ID = -1
        m_Item = pItem
    End Sub

    Sub New(pID As Integer, pItem As String)
        m_ID = pID
        m_Item = pItem
    End Sub

    Sub New(pID As Integer, pItem As String, pManufacturer As String)
        m_ID = pID
        m_Item = pItem
        m_Manufacturer = pManufacturer
    End Sub

    ''' <summary>
    ''' Orders by Item name using String.CompareTo, which compares culturally rather than ordinally;
    ''' a non-Equipment argument, Nothing included, throws ArgumentException.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        If TypeOf obj Is Equipment Then
            Dim Equipment As Equipment = CType(obj, Equipment)
            Return m_Item.CompareTo(Equipment.m_Item)
        End If
        Throw New ArgumentException("Object is not a Equipment")
    End Function

    Public Overrides Function ToString() As String
        Return m_Item
    End Function

    ''' <summary>
    ''' Same lookup rule as the dive type helper: with "1,,4" and both IDs in the dictionary, the
    ''' empty piece fails IsNumeric and the result is the two item names joined by a comma.
    ''' </summary>
    Public Shared Function GetEquipmentString(EquipmentDict As Dictionary(Of Integer, Equipment), EquipmentIDs As String) As String
        Dim List() As String = EquipmentIDs.Split(",")
        Dim retVal As String = ""
        For Each EquipmentID In List
            If IsNumeric(EquipmentID) Then
                If EquipmentDict.ContainsKey(EquipmentID) Then
                    retVal &= EquipmentDict(EquipmentID).ToString & ","
                End If
            End If
        Next
        Return retVal.TrimEnd(",")
    End Function

    ''' <summary>
    ''' Returns True only when the configured day count is numeric and positive and the query finds
    ''' at least one matching row; any other case returns False without querying.
    ''' </summary>
    Public Shared Function GetRevisionWarning() As Boolean
        ' A missing EquipWarn setting defaults to "0", which switches the check off.
        Dim Days As String = Settings.GetString("Start", "EquipWarn", "0")
        If IsNumeric(Days) Then
            ' Zero or negative values such as "-5" also skip the query.
            If CDbl(Days) > 0 Then
                ' DateDiff('d', Now(), DateRN) counts days from now until DateRN; with Days =
                ' "14", an item due in 10 days or already overdue (a negative difference) matches,
                ' while one due in 20 days does not.
                Dim strSQL As String = "SELECT * FROM Equipment WHERE DateDiff('d',Now(),DateRN) <= " & Days
                LogDB.LoadData(strSQL, "Equipment")
                ' The count is read from the shared LogDB.DBTable, where LoadData is relied on to
                ' have placed the query's rows.
                If LogDB.DBTable.Rows.Count > 0 Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function


End Class
End Namespace
