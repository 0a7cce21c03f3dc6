Imports Alrevo.Tools, Alrevo.Reporting, Alrevo.Converter

Namespace Logbook
''' <summary>
''' Plain holder for one logbook entry. Dive has no constructor, so every String field starts as
''' Nothing rather than "". Booleans start False, and Number, Divetime and Depth start at 0.
''' Nullable fields stay without a value until set.
''' </summary>
Public Class Dive

    ''' <summary>
    ''' ID and Number are separate values. Info reports the first and last dive from Number, so
    ''' changing one does not change the other.
    ''' </summary>
    Private m_ID As Long
    Private m_Number As Long
    ''' <summary>
    ''' Divedate cannot be empty. If it is never set, it holds the default Date value, while
    ''' Entrytime can stay without a value.
    ''' </summary>
    Private m_Divedate As Date
    ''' <summary>
    ''' Entrytime is a full nullable DateTime kept apart from Divedate, and nothing in this class
    ''' merges the two, so a set Entrytime may carry a date part that differs from Divedate.
    ''' </summary>
    Private m_Entrytime As Nullable(Of DateTime)
    ''' <summary>
    ''' The surface interval is held as free text and is not parsed or checked here, so any string,
    ''' including Nothing, is accepted.
    ''' </summary>
    Private m_Surfint As String
    ''' <summary>
    ''' Country, City and Place are each kept twice, as display text and as a nullable ID. Setting
    ''' one does not update the other.
    ''' </summary>
    Private m_Country As String
    ''' <summary>
    ''' CountryID has no value on a new Dive, so callers must test HasValue before reading Value, or
    ''' reading it throws.
    ''' </summary>
    Private m_CountryID As Nullable(Of Long)
    Private m_City As String
    Private m_CityID As Nullable(Of Long)
    Private m_Place As String
    Private m_PlaceID As Nullable(Of Long)
    ''' <summary>
    ''' Divetime and Depth are plain Doubles, so a missing value cannot be told apart from 0 here,
    ''' unlike DepthAvg.
    ''' </summary>
    Private m_Divetime As Double
    Private m_Depth As Double
    ''' <summary>
    ''' Buddy and BuddyIDs form another text-and-ID pair, both plain strings; changing the names
    ''' does not change the ID text, and neither is checked against the other.
    ''' </summary>
    Private m_Buddy As String
    Private m_BuddyIDs As String
    Private m_Signature As String
    Private m_Comments As String
    ''' <summary>
    ''' Water and Entry are nullable integer codes stored exactly as given, with no range check, so
    ''' any Integer or no value at all can be held.
    ''' </summary>
    Private m_Water As Nullable(Of Integer)
    Private m_Entry As Nullable(Of Integer)
    ''' <summary>
    ''' Divetype is text, not a DiveType. DiveType.GetDiveTypeString resolves a comma-separated ID
    ''' text into names.
    ''' </summary>
    Private m_Divetype As String
    ''' <summary>
    ''' These single-tank fields are separate from TankList. Nothing here keeps them in step with
    ''' its entries.
    ''' </summary>
    Private m_Tanktype As Nullable(Of Integer)
    ''' <summary>
    ''' Tanksize and the start and end pressures are independent nullable Doubles; nothing here
    ''' requires the start pressure to exceed the end pressure or derives any figure from them.
    ''' </summary>
    Private m_Tanksize As Nullable(Of Double)
    Private m_PresS As Nullable(Of Double)
    Private m_PresE As Nullable(Of Double)
    ''' <summary>
    ''' Gas is free text, while O2 and He are separate nullable numbers further down; setting one
    ''' does not fill in or check the others.
    ''' </summary>
    Private m_Gas As String
    Private m_Weather As String
    Private m_UWCurrent As String
    Private m_Surface As String
    ''' <summary>
    ''' Visibility is a nullable integer, while VisHor and VisVer hold text; the three are set
    ''' independently and none is computed from another.
    ''' </summary>
    Private m_Visibility As Nullable(Of Integer)
    Private m_Airtemp As Nullable(Of Double)
    Private m_Watertemp As Nullable(Of Double)
    Private m_Weight As Nullable(Of Double)
    ''' <summary>
    ''' Deco and Decostops are stored independently, so setting Deco to False leaves any Decostops
    ''' text in place, and stops can be present while Deco stays False.
    ''' </summary>
    Private m_Deco As Boolean
    Private m_Decostops As String
    ''' <summary>
    ''' Rep is a plain Boolean and RepNumber a separate nullable integer; a RepNumber can be set
    ''' while Rep is False, since nothing here links them.
    ''' </summary>
    Private m_Rep As Boolean
    Private m_Altitude As String
    Private m_Divesuit As String
    Private m_Computer As String
    ''' <summary>
    ''' ProfileInt is nullable and the five Profile strings are stored as given; no parsing happens
    ''' in this class, so their format is set by whatever code writes them.
    ''' </summary>
    Private m_ProfileInt As Nullable(Of Integer)
    Private m_Profile As String
    Private m_UsedEquip As String
    Private m_PresW As Nullable(Of Double)
    Private m_Profile2 As String
    Private m_Profile3 As String
    Private m_DepthAvg As Nullable(Of Double)
    ''' <summary>
    ''' A new Dive has no UUID, because nothing here generates one, so code that needs an identity
    ''' must assign it before relying on HasValue.
    ''' </summary>
    Private m_UUID As Nullable(Of Guid)
    ''' <summary>
    ''' Updated is never stamped by any setter in this class; it changes only when a caller assigns
    ''' it.
    ''' </summary>
    Private m_Updated As Nullable(Of DateTime)
    Private m_Profile4 As String
    Private m_Profile5 As String
    Private m_RepNumber As Nullable(Of Integer)
    Private m_VisHor As String
    Private m_VisVer As String
    Private m_CNS As String
    Private m_PGStart As String
    Private m_PGEnd As String
    Private m_Divemaster As String
    Private m_Boat As String
    ''' <summary>
    ''' Rating accepts any Integer or no value, with no bounds applied here.
    ''' </summary>
    Private m_Rating As Nullable(Of Integer)
    Private m_O2 As Nullable(Of Double)
    Private m_He As Nullable(Of Double)
    ''' <summary>
    ''' DblTank is a stored flag only; it is not derived from TankList and does not affect
    ''' HasMultipleTanks, so the two can disagree.
    ''' </summary>
    Private m_DblTank As Boolean
    Private m_SupplyType As Nullable(Of Integer)
    ''' <summary>
    ''' MinPPO2 and MaxPPO2 are set separately, and nothing here checks that the minimum stays at or
    ''' below the maximum.
    ''' </summary>
    Private m_MinPPO2 As Nullable(Of Double)
    Private m_MaxPPO2 As Nullable(Of Double)
    ''' <summary>
    ''' ShopID and TripID are nullable Integer, unlike the nullable Long location IDs, so values
    ''' beyond Integer's range cannot be stored in them.
    ''' </summary>
    Private m_ShopID As Nullable(Of Integer)
    Private m_TripID As Nullable(Of Integer)
    ''' <summary>
    ''' Tag is carried for callers and is never read by this class.
    ''' </summary>
    Private m_Tag As Object
    ''' <summary>
    ''' Created empty so that HasMultipleTanks works on a new Dive. It must not be set to Nothing,
    ''' or the instance methods that read it will throw.
    ''' </summary>
    Private m_TankList As New List(Of Tank)

    ''' <summary>
    ''' The setter stores any Long, including zero or negatives, without validation; the shared tank
    ''' methods take the dive ID as an Integer instead.
    ''' </summary>
    Public Property ID() As Long
        Get
            Return m_ID
        End Get
        Set(ByVal value As Long)
            m_ID = value
        End Set
    End Property

    Public Property Number() As Long
        Get
            Return m_Number
        End Get
        Set(ByVal value As Long)
            m_Number = value
        End Set
    End Property

    ''' <summary>
    ''' The setter keeps the value as given, including any time-of-day part; no truncation to the
    ''' date happens here.
    ''' </summary>
    Public Property Divedate() As Date
        Get
            Return m_Divedate
        End Get
        Set(ByVal value As Date)
            m_Divedate = value
        End Set
    End Property

    Public Property Entrytime() As Nullable(Of DateTime)
        Get
            Return m_Entrytime
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            m_Entrytime = value
        End Set
    End Property

    Public Property Surfint() As String
        Get
            Return m_Surfint
        End Get
        Set(ByVal value As String)
            m_Surfint = value
        End Set
    End Property

    Public Property Country() As String
        Get
            Return m_Country
        End Get
        Set(ByVal value As String)
            m_Country = value
        End Set
    End Property

    Public Property CountryID() As Nullable(Of Long)
        Get
            Return m_CountryID
        End Get
        Set(ByVal value As Nullable(Of Long))
            m_CountryID = value
        End Set
    End Property

    Public Property City() As String
        Get
            Return m_City
        End Get
        Set(ByVal value As String)
            m_City = value
        End Set
    End Property

    Public Property CityID() As Nullable(Of Long)
        Get
            Return m_CityID
        End Get
        Set(ByVal value As Nullable(Of Long))
            m_CityID = value
        End Set
    End Property

    Public Property Place() As String
        Get
            Return m_Place
        End Get
        Set(ByVal value As String)
            m_Place = value
        End Set
    End Property

    Public Property PlaceID() As Nullable(Of Long)
        Get
            Return m_PlaceID
        End Get
        Set(ByVal value As Nullable(Of Long))
            m_PlaceID = value
        End Set
    End Property

    ''' <summary>
    ''' Any Double is stored without rounding or conversion, so a negative or zero value is held
    ''' just like a real one.
    ''' </summary>
    Public Property Divetime() As Double
        Get
            Return m_Divetime
        End Get
        Set(ByVal value As Double)
            m_Divetime = value
        End Set
    End Property

    Public Property Depth() As Double
        Get
            Return m_Depth
        End Get
        Set(ByVal value As Double)
            m_Depth = value
        End Set
    End Property

    Public Property Buddy() As String
        Get
            Return m_Buddy
        End Get
        Set(ByVal value As String)
            m_Buddy = value
        End Set
    End Property

    Public Property BuddyIDs() As String
        Get
            Return m_BuddyIDs
        End Get
        Set(ByVal value As String)
            m_BuddyIDs = value
        End Set
    End Property

    Public Property Signature() As String
        Get
            Return m_Signature
        End Get
        Set(ByVal value As String)
            m_Signature = value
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

    Public Property Water() As Nullable(Of Integer)
        Get
            Return m_Water
        End Get
        Set(ByVal value As Nullable(Of Integer))
            m_Water = value
        End Set
    End Property

    Public Property Entry() As Nullable(Of Integer)
        Get
            Return m_Entry
        End Get
        Set(ByVal value As Nullable(Of Integer))
            m_Entry = value
        End Set
    End Property

    Public Property Divetype() As String
        Get
            Return m_Divetype
        End Get
        Set(ByVal value As String)
            m_Divetype = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning Tanktype changes only this field; the entries in TankList are not touched.
    ''' </summary>
    Public Property Tanktype() As Nullable(Of Integer)
        Get
            Return m_Tanktype
        End Get
        Set(ByVal value As Nullable(Of Integer))
            m_Tanktype = value
        End Set
    End Property

    Public Property Tanksize() As Nullable(Of Double)
        Get
            Return m_Tanksize
        End Get
        Set(ByVal value As Nullable(Of Double))
            m_Tanksize = value
        End Set
    End Property

    Public Property PresS() As Nullable(Of Double)
        Get
            Return m_PresS
        End Get
        Set(ByVal value As Nullable(Of Double))
            m_PresS = value
        End Set
    End Property

    Public Property PresE() As Nullable(Of Double)
        Get
            Return m_PresE
        End Get
        Set(ByVal value As Nullable(Of Double))
            m_PresE = value
        End Set
    End Property

    Public Property Gas() As String
        Get
            Return m_Gas
        End Get
        Set(ByVal value As String)
            m_Gas = value
        End Set
    End Property

    Public Property Weather() As String
        Get
            Return m_Weather
        End Get
        Set(ByVal value As String)
            m_Weather = value
        End Set
    End Property

    Public Property UWCurrent() As String
        Get
            Return m_UWCurrent
        End Get
        Set(ByVal value As String)
            m_UWCurrent = value
        End Set
    End Property

    Public Property Surface() As String
        Get
            Return m_Surface
        End Get
        Set(ByVal value As String)
            m_Surface = value
        End Set
    End Property

    Public Property Visibility() As Nullable(Of Integer)
        Get
            Return m_Visibility
        End Get
        Set(ByVal value As Nullable(Of Integer))
            m_Visibility = value
        End Set
    End Property

    Public Property Airtemp() As Nullable(Of Double)
        Get
            Return m_Airtemp
        End Get
        Set(ByVal value As Nullable(Of Double))
            m_Airtemp = value
        End Set
    End Property

    Public Property Watertemp() As Nullable(Of Double)
        Get
            Return m_Watertemp
        End Get
        Set(ByVal value As Nullable(Of Double))
            m_Watertemp = value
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

    Public Property Deco() As Boolean
        Get
            Return m_Deco
        End Get
        Set(ByVal value As Boolean)
            m_Deco = value
        End Set
    End Property

    Public Property Decostops() As String
        Get
            Return m_Decostops
        End Get
        Set(ByVal value As String)
            m_Decostops = value
        End Set
    End Property

    Public Property Rep() As Boolean
        Get
            Return m_Rep
        End Get
        Set(ByVal value As Boolean)
            m_Rep = value
        End Set
    End Property

    Public Property Altitude() As String
        Get
            Return m_Altitude
        End Get
        Set(ByVal value As String)
            m_Altitude = value
        End Set
    End Property

    Public Property Divesuit() As String
        Get
            Return m_Divesuit
        End Get
        Set(ByVal value As String)
            m_Divesuit = value
        End Set
    End Property

    Public Property Computer() As String
        Get
            Return m_Computer
        End Get
        Set(ByVal value As String)
            m_Computer = value
        End Set
    End Property

    Public Property ProfileInt() As Nullable(Of Integer)
        Get
            Return m_ProfileInt
        End Get
        Set(ByVal value As Nullable(Of Integer))
            m_ProfileInt = value
        End Set
    End Property

    Public Property Profile() As String
        Get
            Return m_Profile
        End Get
        Set(ByVal value As String)
            m_Profile = value
        End Set
    End Property

    Public Property UsedEquip() As String
        Get
            Return m_UsedEquip
        End Get
        Set(ByVal value As String)
            m_UsedEquip = value
        End Set
    End Property

    Public Property PresW() As Nullable(Of Double)
        Get
            Return m_PresW
        End Get
        Set(ByVal value As Nullable(Of Double))
            m_PresW = value
        End Set
    End Property

    Public Property Profile2() As String
        Get
            Return m_Profile2
        End Get
        Set(ByVal value As String)
            m_Profile2 = value
        End Set
    End Property

    Public Property Profile3() As String
        Get
            Return m_Profile3
        End Get
        Set(ByVal value As String)
            m_Profile3 = value
        End Set
    End Property

    Public Property DepthAvg() As Nullable(Of Double)
        Get
            Return m_DepthAvg
        End Get
        Set(ByVal value As Nullable(Of Double))
            m_DepthAvg = value
        End Set
    End Property

    ''' <summary>
    ''' The setter accepts no value as well, which returns the Dive to the state a new instance
    ''' starts in.
    ''' </summary>
    Public Property UUID() As Nullable(Of Guid)
        Get
            Return m_UUID
        End Get
        Set(ByVal value As Nullable(Of Guid))
            m_UUID = value
        End Set
    End Property

    Public Property Updated() As Nullable(Of DateTime)
        Get
            Return m_Updated
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            m_Updated = value
        End Set
    End Property

    Public Property Profile4() As String
        Get
            Return m_Profile4
        End Get
        Set(ByVal value As String)
            m_Profile4 = value
        End Set
    End Property

    Public Property Profile5() As String
        Get
            Return m_Profile5
        End Get
        Set(ByVal value As String)
            m_Profile5 = value
        End Set
    End Property

    Public Property RepNumber() As Nullable(Of Integer)
        Get
            Return m_RepNumber
        End Get
        Set(ByVal value As Nullable(Of Integer))
            m_RepNumber = value
        End Set
    End Property

    Public Property VisHor() As String
        Get
            Return m_VisHor
        End Get
        Set(ByVal value As String)
            m_VisHor = value
        End Set
    End Property

    Public Property VisVer() As String
        Get
            Return m_VisVer
        End Get
        Set(ByVal value As String)
            m_VisVer = value
        End Set
    End Property

    Public Property CNS() As String
        Get
            Return m_CNS
        End Get
        Set(ByVal value As String)
            m_CNS = value
        End Set
    End Property

    Public Property PGStart() As String
        Get
            Return m_PGStart
        End Get
        Set(ByVal value As String)
            m_PGStart = value
        End Set
    End Property

    Public Property PGEnd() As String
        Get
            Return m_PGEnd
        End Get
        Set(ByVal value As String)
            m_PGEnd = value
        End Set
    End Property

    Public Property Divemaster() As String
        Get
            Return m_Divemaster
        End Get
        Set(ByVal value As String)
            m_Divemaster = value
        End Set
    End Property

    Public Property Boat() As String
        Get
            Return m_Boat
        End Get
        Set(ByVal value As String)
            m_Boat = value
        End Set
    End Property

    Public Property Rating() As Nullable(Of Integer)
        Get
            Return m_Rating
        End Get
        Set(ByVal value As Nullable(Of Integer))
            m_Rating = value
        End Set
    End Property

    Public Property O2() As Nullable(Of Double)
        Get
            Return m_O2
        End Get
        Set(ByVal value As Nullable(Of Double))
            m_O2 = value
        End Set
    End Property

    Public Property He() As Nullable(Of Double)
        Get
            Return m_He
        End Get
        Set(ByVal value As Nullable(Of Double))
            m_He = value
        End Set
    End Property

    Public Property DblTank() As Boolean
        Get
            Return m_DblTank
        End Get
        Set(ByVal value As Boolean)
            m_DblTank = value
        End Set
    End Property

    Public Property SupplyType() As Nullable(Of Integer)
        Get
            Return m_SupplyType
        End Get
        Set(ByVal value As Nullable(Of Integer))
            m_SupplyType = value
        End Set
    End Property

    Public Property MinPPO2() As Nullable(Of Double)
        Get
            Return m_MinPPO2
        End Get
        Set(ByVal value As Nullable(Of Double))
            m_MinPPO2 = value
        End Set
    End Property

    Public Property MaxPPO2() As Nullable(Of Double)
        Get
            Return m_MaxPPO2
        End Get
        Set(ByVal value As Nullable(Of Double))
            m_MaxPPO2 = value
        End Set
    End Property

    Public Property ShopID() As Nullable(Of Integer)
        Get
            Return m_ShopID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            m_ShopID = value
        End Set
    End Property

    Public Property TripID() As Nullable(Of Integer)
        Get
            Return m_TripID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            m_TripID = value
        End Set
    End Property

    ''' <summary>
    ''' Tag holds any object reference, or Nothing, and the Dive passes it back unchanged.
    ''' </summary>
    Public Property Tag() As Object
        Get
            Return m_Tag
        End Get
        Set(ByVal value As Object)
            m_Tag = value
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the caller's list itself. Later changes to that list show through this
    ''' Dive.
    ''' </summary>
    Public Property TankList() As List(Of Tank)
        Get
            ' The getter hands back the live list, so a caller adding or removing tanks through it
            ' changes what HasMultipleTanks reports on this Dive.
            Return m_TankList
        End Get
        Set(ByVal value As List(Of Tank))
            ' The list is stored as given, so the rule that m_TankList must not be Nothing rests
            ' with the code that assigns it.
            m_TankList = value
        End Set
    End Property

    ''' <summary>
    ''' Looks only at the tanks held in memory, and needs at least two of them.
    ''' </summary>
    Public Function HasMultipleTanks() As Boolean
        ' For example, a list with one tank gives 1 > 1, which is False, and a list with two tanks
        ' gives True; entries are counted whatever their contents.
        Return m_TankList.Count > 1
    End Function

    ''' <summary>
    ''' Counts stored rows in the Tank table whose LogID matches, rather than the in-memory list.
    ''' The scalar passes through ToNumericInt before the test.
    ''' </summary>
    Public Shared Function HasMultipleTanks(DiveID As Integer) As Boolean
        ' Each call queries the database, so tanks added to a Dive's TankList but not yet saved
        ' are not seen; for example, two stored rows for the ID give a count of 2 and the test
        ' returns True, while no rows give 0 and False.
        Return ToNumericInt(Common.LogDB.SQLScalar("SELECT Count(LogID) AS Anz FROM Tank WHERE LogID=" & DiveID.ToString)) > 0
    End Function

    ''' <summary>
    ''' Stops at the first tank flagged Rebreather. An empty list gives False, and Nothing throws.
    ''' </summary>
    Public Shared Function IsRebreatherDive(TankList As List(Of Tank)) As Boolean
        ' Only the Rebreather flag of each Tank is read, so list order affects just how soon the
        ' loop can return, not the result.
        For Each Tank As Tank In TankList
            If Tank.Rebreather Then
                Return True
            End If
        Next
        ' Reached when no tank in the list is flagged, which includes the empty list.
        Return False
    End Function

    ''' <summary>
    ''' Loads the stored tanks for the dive, then applies the list check above.
    ''' </summary>
    Public Shared Function IsRebreatherDive(DiveID As Integer) As Boolean
        ' The stored tanks go through the list overload, so both forms use the same test; the
        ' TankList of any Dive instance in memory is not consulted here.
        Return IsRebreatherDive(Logbook.Collections.GetTankList(DiveID))
    End Function
End Class
End Namespace
