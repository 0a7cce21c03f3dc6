Imports Alrevo.Converter
Imports Alrevo.Calculations

Namespace Logbook
''' <summary>
''' Builds the pick-lists for the logbook entry forms. Each method reads the logbook database
''' through LogDB, and some merge the stored values with default texts or unit-dependent presets.
''' </summary>
Public Class Collections

  'Lists

  ''' <summary>
  ''' Returns a list of all countries in the logbook
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetCountryList() As List(Of Country)
    Return Collections.GetCountryList(False)
  End Function

  ''' <summary>
  ''' Returns all countries, linked and unlinked
  ''' </summary>
  ''' <param name="OnlyLinked">False: Returns all countries, including unlinked
  ''' True: Returns only linked countries</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetCountryList(ByVal OnlyLinked As Boolean) As List(Of Country)
    Dim Countries As New List(Of Country)
    Dim Command As String
    Dim cRow As DataRow

    ' Unlinked countries are free text in Logbook with no CountryID. They come first, then the
    ' Country table, and each part is sorted on its own, so the combined list is not sorted
    ' overall. A name can appear twice, once unlinked and once linked.
    If OnlyLinked = False Then
      'Add unlinked countries
      Command = "SELECT Country FROM Logbook WHERE CountryID Is Null GROUP BY Country ORDER BY Country"
      LogDB.LoadData(Command, "Location")
      For Each cRow In LogDB.DBTable.Rows
        Countries.Add(New Country(Format.ToNormalString(cRow("Country"))))
      Next
    End If

    'Add linked countries
    Command = "SELECT ID, Country FROM Country ORDER BY Country"
    LogDB.LoadData(Command, "Location")
    For Each cRow In LogDB.DBTable.Rows
      Countries.Add(New Country(cRow("ID"), Format.ToNormalString(cRow("Country")), True))
    Next

    Return Countries
  End Function

  ''' <summary>
  ''' Returns a list of all cities in the logbook
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetCityList() As List(Of City)
    Return Collections.GetCityList("", False)
  End Function

  ''' <summary>
  ''' Returns a list of all cities in the logbook from a country
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetCityList(ByVal FromCountry As String) As List(Of City)
    Return Collections.GetCityList(FromCountry, False)
  End Function

  ''' <summary>
  ''' Returns all cities, linked and unlinked
  ''' </summary>
  ''' <param name="FromCountry">If not empty, only cities of this country are included</param>
  ''' <param name="OnlyLinked">False: Returns all cities, including unlinked
  ''' True: Returns only linked cities</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetCityList(ByVal FromCountry As String, ByVal OnlyLinked As Boolean) As List(Of City)
    Dim Cities As New List(Of City)
    Dim Command As String
    Dim cRow As DataRow

    If OnlyLinked = False Then
      'Add unlinked cities
      If FromCountry = "" Then
        Command = "SELECT City FROM Logbook WHERE CityID Is Null GROUP BY City ORDER BY City"
      Else
        Command = String.Format("SELECT City FROM Logbook WHERE Country = '{0}' AND CityID Is Null GROUP BY City ORDER BY City", SQL.ToSQLString(FromCountry))
      End If
      LogDB.LoadData(Command, "Location")
      For Each cRow In LogDB.DBTable.Rows
        Cities.Add(New City(Format.ToNormalString(cRow("City"))))
      Next
    End If

    'Add liked cities
    If FromCountry = "" Then
      Command = "SELECT ID, City FROM City ORDER BY City"
    Else
      Command = "SELECT City.ID, City.City FROM City INNER JOIN Logbook ON City.ID = Logbook.CityID "
      Command += String.Format("WHERE Logbook.Country='{0}' GROUP BY City.ID, City.City ORDER BY City.City", SQL.ToSQLString(FromCountry))
    End If
    LogDB.LoadData(Command, "Location")
    For Each cRow In LogDB.DBTable.Rows
      Cities.Add(New City(cRow("ID"), Format.ToNormalString(cRow("City")), True))
    Next

    Return Cities
  End Function

  ''' <summary>
  ''' Returns a list of all places in the logbook
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetPlaceList() As List(Of Place)
    Return Collections.GetPlaceList("", False)
  End Function

  ''' <summary>
  ''' Returns a list of all places in the logbook from a city
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetPlaceList(ByVal FromCity As String) As List(Of Place)
    Return Collections.GetPlaceList(FromCity, False)
  End Function

  ''' <summary>
  ''' Returns all places, linked and unlinked
  ''' </summary>
  ''' <param name="FromCity">If not empty, only places of this city are included</param>
  ''' <param name="OnlyLinked">False: Returns all places, including unlinked
  ''' True: Returns only linked places</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetPlaceList(ByVal FromCity As String, ByVal OnlyLinked As Boolean) As List(Of Place)
    Dim Places As New List(Of Place)
    Dim Command As String
    Dim cRow As DataRow

    If OnlyLinked = False Then
      'Add unlinked places
      If FromCity = "" Then
        Command = "SELECT Place FROM Logbook WHERE PlaceID Is Null GROUP BY Place ORDER BY Place"
      Else
        Command = String.Format("SELECT Place FROM Logbook WHERE City = '{0}' AND PlaceID Is Null GROUP BY Place ORDER BY Place", SQL.ToSQLString(FromCity))
      End If
      LogDB.LoadData(Command, "Location")
      For Each cRow In LogDB.DBTable.Rows
        Places.Add(New Place(Format.ToNormalString(cRow("Place"))))
      Next
    End If

    'Add linked places
    If FromCity = "" Then
      Command = "SELECT ID, Place FROM Place ORDER BY Place"
    Else
      Command = "SELECT Place.ID, Place.Place FROM Place INNER JOIN Logbook ON Place.ID = Logbook.PlaceID "
      Command += String.Format("WHERE Logbook.City='{0}' GROUP BY Place.ID, Place.Place ORDER BY Place.Place", SQL.ToSQLString(FromCity))
    End If
    LogDB.LoadData(Command, "Location")
    For Each cRow In LogDB.DBTable.Rows
      Places.Add(New Place(cRow("ID"), Format.ToNormalString(cRow("Place")), True))
    Next

    Return Places
  End Function

  ''' <summary>
  ''' Returns a list of all buddy groups in the logbook with their IDs
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetBuddyGroupList() As List(Of BuddyGroup)
    Dim Buddy As Buddy
    Dim BuddyGroup As BuddyGroup
    Dim BuddyGroupList As New List(Of BuddyGroup)
    Dim UnsortedBuddylist As List(Of Buddy)
    Dim Command As String
    Dim BuddyIDs() As String
    Dim Row As DataRow
    Dim cRow As DataRow
    Dim cTable As DataTable
    Dim i As Integer

    'Add unlinked buddys
    Command = "SELECT Buddy FROM Logbook WHERE BuddyIDs Is Null Or BuddyIDs = '' GROUP BY Buddy ORDER BY Buddy"
    LogDB.LoadData(Command, "Buddies")
    For Each cRow In LogDB.DBTable.Rows
      BuddyGroup = New BuddyGroup(Format.ToNormalString(cRow("Buddy")))
      BuddyGroupList.Add(BuddyGroup)
    Next

    'Add linked buddys
    Command = "SELECT ID, FirstName, LastName FROM Buddy ORDER BY FirstName"
    LogDB.LoadData(Command, "Buddies")
    For Each Row In LogDB.DBTable.Rows
      ' Every Buddy row becomes a one-member group, whether or not any log uses it.
      Buddy = New Buddy(Row("ID"), Format.ToNormalString(Row("FirstName")), Format.ToNormalString(Row("LastName")), True)
      BuddyGroupList.Add(New BuddyGroup(Buddy))
    Next

    'Add buddy groups
    Command = "SELECT BuddyIDs FROM Logbook WHERE BuddyIDs Is Not Null And BuddyIDs <> '' GROUP BY BuddyIDs ORDER BY BuddyIDs"
    LogDB.LoadData(Command, "Buddies")
    ' Each LoadData call replaces LogDB.DBTable, and the lookups inside this loop call LoadData
    ' again. The group rows are therefore held in cTable, so the outer loop keeps iterating them.
    cTable = LogDB.DBTable
    For Each cRow In cTable.Rows
      UnsortedBuddylist = New List(Of Buddy)
      BuddyIDs = Split(cRow("BuddyIDs").ToString, ",")
      ' A BuddyIDs value with no comma is a single buddy, who already appears once from the Buddy
      ' table pass, so only values with at least one comma become groups. A value like "5," splits
      ' into two parts, passes this check and yields a group holding one buddy.
      If BuddyIDs.Length > 1 Then
        For i = 0 To BuddyIDs.Length - 1
          ' Empty or non-numeric parts are skipped because the part is placed into the SQL text as
          ' a bare number.
          If BuddyIDs(i) <> "" AndAlso IsNumeric(BuddyIDs(i)) Then
            LogDB.LoadData(String.Format("SELECT ID, FirstName, LastName FROM Buddy WHERE ID={0}", BuddyIDs(i)), "Buddy")
            ' An ID with no matching Buddy row is left out, so a group can end up with fewer
            ' members than its ID string lists, or none. Members keep the order of the ID string,
            ' not name order.
            If LogDB.DBTable.Rows.Count = 1 Then
              Row = LogDB.DBTable.Rows(0)
              UnsortedBuddylist.Add(New Buddy(Row("ID"), _
                Format.ToNormalString(Row("FirstName")), _
                Format.ToNormalString(Row("LastName")), True))
            End If
          End If
        Next
        BuddyGroupList.Add(New BuddyGroup(UnsortedBuddylist))
      End If
    Next

    Return BuddyGroupList
  End Function

  ''' <summary>
  ''' Returns a sorted list of all linked buddies from the logbook
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetBuddyList() As List(Of Buddy)
    ' Only Buddy table rows are returned; free-text buddies from the Logbook are not included,
    ' unlike GetBuddyGroupList.
    Dim Buddy As Buddy
    Dim BuddyList As New List(Of Buddy)
    Dim Command As String
    Dim Row As DataRow

    Command = "SELECT ID, FirstName, LastName FROM Buddy ORDER BY FirstName"
    LogDB.LoadData(Command, "Buddies")
    For Each Row In LogDB.DBTable.Rows
      Buddy = New Buddy(Row("ID"), Format.ToNormalString(Row("FirstName")), Format.ToNormalString(Row("LastName")), True)
      BuddyList.Add(Buddy)
    Next
    Return BuddyList
  End Function

  ''' <summary>
  ''' Returns a list of all divetypes in the logbook
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetDiveTypeList() As List(Of DiveType)
    Dim DiveType As DiveType
    Dim DiveTypes As New List(Of DiveType)
    Dim Command As String
    Dim Row As DataRow

    Command = "SELECT * FROM Divetype ORDER BY SortOrd"
    LogDB.LoadData(Command, "DiveType")
    For Each Row In LogDB.DBTable.Rows
      DiveType = New DiveType(Row("ID"), _
                              Format.ToNormalString(Row("Typename")), _
                              Format.ToNumericInt(Row("SortOrd")))
      DiveTypes.Add(DiveType)
    Next
    Return DiveTypes
  End Function

  ''' <summary>
  ''' Returns a dictionary of all divetypes in the logbook
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetDiveTypeDict() As Dictionary(Of Integer, DiveType)

    Dim dict As New Dictionary(Of Integer, DiveType)

    For Each Item As DiveType In GetDiveTypeList()
      ' Dictionary.Add throws ArgumentException if two rows share an ID.
      dict.Add(Item.ID, Item)
    Next

    Return dict
  End Function

  ''' <summary>
  ''' Returns a list of all equipment in the logbook
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetEquipmentList() As List(Of Equipment)
    Return GetEquipmentList(False)
  End Function

  ''' <summary>
  ''' Returns a list of all equipment in the logbook
  ''' </summary>
  ''' <param name="NextRevision">If true only items are returned, where the next revision date
  ''' is within the days of the EquipWarn setting</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetEquipmentList(ByVal NextRevision As Boolean) As List(Of Equipment)
    Dim Equip As Equipment
    Dim EquipList As New List(Of Equipment)
    Dim Command As String
    Dim Warn_Days As String
    Dim Row As DataRow

    ' The filter applies only when the EquipWarn setting is a number above zero. Otherwise the
    ' full list is returned, just as when NextRevision is False.
    If NextRevision Then
      'Only items with upcoming revision are returned
      Warn_Days = Settings.GetString("Start", "EquipWarn", "0")
      ' Warn_Days is pasted into the SQL text, so only a value that passes IsNumeric is used. With
      ' EquipWarn "30", items whose next revision is at most 30 days away are returned, and
      ' overdue items count too.
      If IsNumeric(Warn_Days) AndAlso CDbl(Warn_Days) > 0 Then
        Command = "SELECT * FROM Equipment WHERE DateDiff('d',Now(),DateRN) <= " & Warn_Days & " ORDER BY Object"
      Else
        Command = "SELECT * FROM Equipment ORDER BY Object"
      End If
    Else
      'All equipment items are returned
      Command = "SELECT * FROM Equipment ORDER BY Object"
    End If
    LogDB.LoadData(Command, "Equipment")
    For Each Row In LogDB.DBTable.Rows
      Equip = New Equipment
      Equip.Item = Format.ToNormalString(Row("Object"))
      Equip.ID = Row("ID")
      Equip.Manufacturer = Format.ToNormalString(Row("Manufacturer"))
      Equip.DatePurchase = Format.ToNothing(Row("DateP"))
      Equip.DateRevisionLast = Format.ToNothing(Row("DateR"))
      Equip.DateRevisionNext = Format.ToNothing(Row("DateRN"))
      Equip.Weight = Format.ToNothingOrDouble(Row("Weight"))
      Equip.Inactive = Format.ToBoolean(Row("Inactive"))
      EquipList.Add(Equip)
    Next

    Return EquipList
  End Function

  ''' <summary>
  ''' Returns a dictionary with all equipment items as string of the logbook, where the keys are the IDs
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetEquipmentDict() As Dictionary(Of Integer, Equipment)

    Dim dict As New Dictionary(Of Integer, Equipment)

    For Each Item As Equipment In GetEquipmentList()
      ' Dictionary.Add throws ArgumentException if two equipment rows share an ID.
      dict.Add(Item.ID, Item)
    Next

    Return dict
  End Function

  ''' <summary>
  ''' Returns a dictionary of userdefined items and values to a log entry
  ''' </summary>
  ''' <param name="ID">Log ID</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetUserdefinedDict(ByVal ID As Integer) As Dictionary(Of String, String)

    Dim Dict As New Dictionary(Of String, String)
    Dim ColName As String
    Dim Value As String
    Dim i As Integer

    LogDB.LoadData("SELECT * FROM Userdefined WHERE LogID=" & ID.ToString, "Userdef")
    ' Columns 0 and 1 are skipped, and UUID and Updated are excluded below. The remaining columns
    ' are the user-defined fields.
    For i = 2 To LogDB.DBTable.Columns.Count - 1
      ColName = LogDB.DBTable.Columns.Item(i).ColumnName
      If ColName <> "UUID" AndAlso ColName <> "Updated" Then
        ' When the log has no Userdefined row, every field still gets a key with an empty value,
        ' so callers always see the same set of keys. Only the first row is read.
        If LogDB.DBTable.Rows.Count = 0 Then
          Value = ""
        Else
          Value = Format.ToNormalString(LogDB.DBTable.Rows(0).Item(i))
        End If
        Dict.Add(ColName, Value)
      End If
    Next

    Return Dict
  End Function

  ''' <summary>
  ''' Returns a list of common and default weatherdescriptions of the logbook
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetWeatherList() As List(Of String)
    Dim Weathers As New List(Of String)
    Dim Command As String
    Dim Row As DataRow

    For i = 18061 To 18066 'Common values
      Weathers.Add(lngDLL.LoadText(i))
    Next

    Command = "SELECT Weather FROM Logbook GROUP BY Weather ORDER BY Weather"
    LogDB.LoadData(Command, "Weather")
    For Each Row In LogDB.DBTable.Rows
      Weathers.Add(Format.ToNormalString(Row("Weather")))
    Next
    ' The default texts are added before the stored values, so a stored value that equals a
    ' default is dropped. Sort then orders the merged list alphabetically.
    Weathers = RemoveDoubleItems(Weathers)
    Weathers.Sort()

    Return Weathers
  End Function

  ''' <summary>
  ''' Returns a list of common and default divesuit descriptions of the logbook
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetDivesuitList() As List(Of String)
    Dim Divesuits As New List(Of String)
    Dim Command As String
    Dim Row As DataRow

    For i = 18067 To 18072 'Common values
      Divesuits.Add(lngDLL.LoadText(i))
    Next

    Command = "SELECT Divesuit FROM Logbook GROUP BY Divesuit ORDER BY Divesuit"
    LogDB.LoadData(Command, "Divesuit")
    For Each Row In LogDB.DBTable.Rows
      Divesuits.Add(Format.ToNormalString(Row("Divesuit")))
    Next
    Divesuits = RemoveDoubleItems(Divesuits)
    Divesuits.Sort()

    Return Divesuits
  End Function

  ''' <summary>
  ''' Returns a list of common and default altitude descriptions of the logbook
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetAltitudeList() As List(Of String)
    Dim Altitudes As New List(Of String)
    Dim Command As String
    Dim Row As DataRow

    'Common values
    If UnitFeet Then
      Altitudes.Add("0 ft - 3000 ft")
      Altitudes.Add("3000 ft - 5700 ft")
      Altitudes.Add("5700 ft - 8900 ft")
      Altitudes.Add("8900 ft - 13000 ft")
    Else
      Altitudes.Add("0 m - 900 m")
      Altitudes.Add("900 m - 1750 m")
      Altitudes.Add("1750 m - 2700 m")
      Altitudes.Add("2700 m - 4000 m")
    End If

    Command = "SELECT Altitude FROM Logbook GROUP BY Altitude ORDER BY Altitude"
    LogDB.LoadData(Command, "Altitude")
    For Each Row In LogDB.DBTable.Rows
      Altitudes.Add(Format.ToNormalString(Row("Altitude")))
    Next
    ' Altitudes are not sorted, so the four presets stay first in ascending order, followed by the
    ' stored values in SQL order.
    Altitudes = RemoveDoubleItems(Altitudes)

    Return Altitudes
  End Function

  ''' <summary>
  ''' Returns a list of user-entered dive computers of the logbook
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetComputerList() As List(Of String)
    Dim Computer As New List(Of String)
    Dim Command As String
    Dim Row As DataRow

    'User-entered computers
    Command = "SELECT Computer FROM Logbook GROUP BY Computer ORDER BY Computer"
    LogDB.LoadData(Command, "Computer")
    For Each Row In LogDB.DBTable.Rows
      Computer.Add(Format.ToNormalString(Row("Computer")))
    Next

    Return Computer
  End Function

  ''' <summary>
  ''' Returns a list of common and default Start- or Endpressures of the logbook
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetPressureList(ByVal PressureType As ePressureType) As List(Of String)

    Dim Pressures As New List(Of String)
    Dim i As Integer
    Dim Command As String
    Dim Value As Double

    If UnitPsi Then
      Select Case PressureType
        Case ePressureType.Startpressure
          'Most common start pressures
          For i = 1500 To 4000 Step 100
            Pressures.Add(i.ToString)
          Next
        Case ePressureType.Endpressure
          'Most common end pressures
          For i = 0 To 2000 Step 100
            Pressures.Add(i.ToString)
          Next
        Case ePressureType.Workpressure
          Pressures.Add("3000")
          Pressures.Add("4400")
          Command = "SELECT PresW FROM Logbook GROUP BY PresW ORDER BY PresW"
          LogDB.LoadData(Command, "PresW")
          For Each Row As DataRow In LogDB.DBTable.Rows
            Value = Format.ToNumericDbl(Row("PresW"))
            ' Zero or empty stored pressures are skipped so no "0" working pressure is offered.
            If Value > 0 Then
              ' Stored working pressures are converted with Units.ToPSI here, while the metric
              ' branch adds them unchanged. A stored value merges with a preset only when its
              ' formatted text matches exactly.
              Pressures.Add(Format.ToNumericString(Units.ToPSI(Value)))
            End If
          Next
      End Select
    Else
      Select Case PressureType
        Case ePressureType.Startpressure
          'Most common start pressures
          For i = 100 To 300 Step 10
            Pressures.Add(i.ToString)
          Next
        Case ePressureType.Endpressure
          'Most common end pressures
          For i = 0 To 150 Step 10
            Pressures.Add(i.ToString)
          Next
        Case ePressureType.Workpressure
          Pressures.Add("200")
          Pressures.Add("300")
          Command = "SELECT PresW FROM Logbook GROUP BY PresW ORDER BY PresW"
          LogDB.LoadData(Command, "PresW")
          For Each Row As DataRow In LogDB.DBTable.Rows
            Value = Format.ToNumericDbl(Row("PresW"))
            If Value > 0 Then
              Pressures.Add(Format.ToNumericString(Value))
            End If
          Next
      End Select
    End If

    ' The texts are sorted by their numbers, so the metric end pressures come out as "0", "10",
    ' "20" ... "150".
    Pressures = RemoveDoubleItems(Pressures)
    Pressures.Sort(Function(a, b) CDbl(a).CompareTo(CDbl(b)))

    Return Pressures
  End Function

  ''' <summary>
  ''' Returns a list of common weight values for divers
  ''' </summary>
  ''' <returns>List of Strings</returns>
  ''' <remarks></remarks>
  Public Shared Function GetWeightList() As List(Of String)
    Dim Weights As New List(Of String)
    Dim i As Integer

    ' Presets run from 1 to 30 in pounds, or from 1 to 15 in kilograms.
    If UnitLbs Then
      'LBS
      For i = 1 To 30
        Weights.Add(i.ToString)
      Next
    Else
      'KG
      For i = 1 To 15
        Weights.Add(i.ToString)
      Next
    End If

    Return Weights
  End Function

  ''' <summary>
  ''' Returns a list of common tank volumes
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetTanksizeList() As List(Of String)
    Dim Tanksizes As New List(Of String)

    ' Presets follow the volume unit setting; the two branches are separate lists, not conversions
    ' of each other.
    If UnitCuft Then
      Tanksizes.Add("6")
      Tanksizes.Add("13")
      Tanksizes.Add("15")
      Tanksizes.Add("19")
      Tanksizes.Add("23")
      Tanksizes.Add("30")
      Tanksizes.Add("40")
      Tanksizes.Add("50")
      Tanksizes.Add("63")
      Tanksizes.Add("72")
      Tanksizes.Add("80")
      Tanksizes.Add("85")
      Tanksizes.Add("95")
      Tanksizes.Add("100")
      Tanksizes.Add("104")
      Tanksizes.Add("108")
      Tanksizes.Add("120")
      Tanksizes.Add("130")
    Else
      Tanksizes.Add("2")
      Tanksizes.Add("3")
      Tanksizes.Add("4")
      Tanksizes.Add("7")
      Tanksizes.Add("8")
      Tanksizes.Add("10")
      Tanksizes.Add("11")
      Tanksizes.Add("12")
      Tanksizes.Add("15")
      Tanksizes.Add("18")
      Tanksizes.Add("20")
      Tanksizes.Add("24")
    End If
    Return Tanksizes
  End Function

  ''' <summary>
  ''' Returns a list of common tank types like steel or aluminium
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetTankTypeList() As List(Of String)
    Dim Typelist As New List(Of String)
    ' The leading empty entry lets the tank type be left blank.
    Typelist.Add("")
    Typelist.Add(lngDLL.LoadText(18059))
    Typelist.Add(lngDLL.LoadText(18060))
    Typelist.Add("Carbon")
    Return Typelist
  End Function

  ''' <summary>
  ''' Returns a list with the deco/no deco options for a dive
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetDecoNoDecoList() As List(Of String)
    Dim Medicallist As New List(Of String)
    Medicallist.Add(lngDLL.LoadText(18073))
    Medicallist.Add(lngDLL.LoadText(18074))
    Return Medicallist
  End Function

  ''' <summary>
  ''' Returns a list with the eye visibility options
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetVisibilityList() As List(Of String)
    Dim Visibilitylist As New List(Of String)
    ' The leading empty entry lets the visibility be left blank.
    Visibilitylist.Add("")
    Visibilitylist.Add(lngDLL.LoadText(18075))
    Visibilitylist.Add(lngDLL.LoadText(18076))
    Visibilitylist.Add(lngDLL.LoadText(18077))
    Return Visibilitylist
  End Function

  ''' <summary>
  ''' Returns a list of unique horizontal visibility values from logbook
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetVisHorList() As List(Of String)
    Dim VisHorList As New List(Of String)
    Dim Command As String
    Dim Row As DataRow

    ' Only stored values are returned, with no defaults and no further merging beyond GROUP BY.
    Command = "SELECT VisHor FROM Logbook GROUP BY VisHor ORDER BY VisHor"
    LogDB.LoadData(Command, "VisHor")
    For Each Row In LogDB.DBTable.Rows
      VisHorList.Add(Format.ToNormalString(Row("VisHor")))
    Next

    Return VisHorList
  End Function

  ''' <summary>
  ''' Returns a list of unique vertical visibility values from logbook
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetVisVerList() As List(Of String)
    Dim VisVerList As New List(Of String)
    Dim Command As String
    Dim Row As DataRow

    Command = "SELECT VisVer FROM Logbook GROUP BY VisVer ORDER BY VisVer"
    LogDB.LoadData(Command, "VisVer")
    For Each Row In LogDB.DBTable.Rows
      VisVerList.Add(Format.ToNormalString(Row("VisVer")))
    Next

    Return VisVerList
  End Function

  Public Shared Function GetRepNoRepList() As List(Of String)
    Dim Repetitivelist As New List(Of String)
    Repetitivelist.Add(lngDLL.LoadText(18078))
    Repetitivelist.Add(lngDLL.LoadText(18079))
    Return Repetitivelist
  End Function

  Public Shared Function GetWaterTypeList() As List(Of String)
    Dim Watertypelist As New List(Of String)
    ' The leading empty entry lets the water type be left blank.
    Watertypelist.Add("")
    Watertypelist.Add(lngDLL.LoadText(18080))
    Watertypelist.Add(lngDLL.LoadText(18081))
    Watertypelist.Add(lngDLL.LoadText(18188))
    Return Watertypelist
  End Function

  Public Shared Function GetEntryList() As List(Of String)
    Dim Entrylist As New List(Of String)
    ' The leading empty entry lets the entry type be left blank.
    Entrylist.Add("")
    Entrylist.Add(lngDLL.LoadText(18082))
    Entrylist.Add(lngDLL.LoadText(18083))
    Return Entrylist
  End Function

  ''' <summary>
  ''' Returns a list of common and default wave and surface descriptions of the logbook
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetWavesList() As List(Of String)
    Dim Waves As New List(Of String)
    Dim Command As String
    Dim Row As DataRow

    'Common values
    For i = 18176 To 18179
      Waves.Add(lngDLL.LoadText(i))
    Next

    Command = "SELECT Surface FROM Logbook GROUP BY Surface ORDER BY Surface"
    LogDB.LoadData(Command, "Surface")
    For Each Row In LogDB.DBTable.Rows
      Waves.Add(Format.ToNormalString(Row("Surface")))
    Next
    Waves = RemoveDoubleItems(Waves)
    Waves.Sort()

    Return Waves
  End Function

  ''' <summary>
  ''' Returns a list of common and default current descriptions of the logbook
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetCurrentList() As List(Of String)
    Dim Currents As New List(Of String)
    Dim Command As String
    Dim Row As DataRow

    'Common values
    For i = 18180 To 18183
      Currents.Add(lngDLL.LoadText(i))
    Next

    Command = "SELECT UWCurrent FROM Logbook GROUP BY UWCurrent ORDER BY UWCurrent"
    LogDB.LoadData(Command, "UWCurrent")
    For Each Row In LogDB.DBTable.Rows
      Currents.Add(Format.ToNormalString(Row("UWCurrent")))
    Next
    Currents = RemoveDoubleItems(Currents)
    Currents.Sort()

    Return Currents
  End Function

  ''' <summary>
  ''' Returns a list of Tanks for a logbook entry
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetTankList(ByVal DiveID As Integer) As List(Of Tank)
    Dim List As New List(Of Tank)
    Dim Tank As Tank
    Dim Command As String
    Dim Row As DataRow

    Command = String.Format("SELECT O2, He, Tanksize, Tanktype, DblTank, SupplyType, PresS, PresE, PresW FROM Logbook WHERE ID={0}", DiveID)
    LogDB.LoadData(Command, "Tank")
    ' The first tank is stored in the Logbook row itself and gets TankID 0. Further tanks come
    ' from the Tank table in SortOrd order. An unknown DiveID gives an empty list.
    If LogDB.DBTable.Rows.Count > 0 Then
      Row = LogDB.DBTable.Rows(0)
      ' A missing O2 value defaults to 21 percent.
      Tank = New Tank(0, "", Format.ToValueOrDefault(Row("O2"), 21), Format.ToNumericSng(Row("He")))
      Tank.Tanksize = Format.ToNothingOrDouble(Row("Tanksize"))
      Tank.DblTank = Format.ToBoolean(Row("DblTank"))
      Tank.Tanktype = Format.ToNothingOrInteger(Row("Tanktype"))
      ' Any SupplyType other than 0 counts as a rebreather.
      Tank.Rebreather = (Format.ToNumericInt(Row("SupplyType")) <> 0)
      Tank.PresS = Format.ToNothingOrDouble(Row("PresS"))
      Tank.PresE = Format.ToNothingOrDouble(Row("PresE"))
      Tank.PresW = Format.ToNothingOrDouble(Row("PresW"))
      List.Add(Tank)
    End If

    Command = String.Format("SELECT TankID, O2, He, Tanksize, Tanktype, DblTank, SupplyType, PresS, PresE, PresW FROM Tank WHERE LogID={0} ORDER BY SortOrd", DiveID)
    LogDB.LoadData(Command, "Tank")
    For Each Row In LogDB.DBTable.Rows
      Tank = New Tank(Row("TankID"), "", Format.ToValueOrDefault(Row("O2"), 21), Format.ToNumericSng(Row("He")))
      Tank.Tanksize = Format.ToNothingOrDouble(Row("Tanksize"))
      Tank.DblTank = Format.ToBoolean(Row("DblTank"))
      Tank.Tanktype = Format.ToNothingOrInteger(Row("Tanktype"))
      Tank.Rebreather = (Format.ToNumericInt(Row("SupplyType")) <> 0)
      Tank.PresS = Format.ToNothingOrDouble(Row("PresS"))
      Tank.PresE = Format.ToNothingOrDouble(Row("PresE"))
      Tank.PresW = Format.ToNothingOrDouble(Row("PresW"))
      List.Add(Tank)
    Next

    Return List
  End Function

  ''' <summary>
  ''' Returns a list of possible O2-values
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetO2List() As List(Of String)
    Dim List As New List(Of String)
    List.Add("10")
    List.Add("12")
    List.Add("15")
    List.Add("18")
    ' 21 matches the O2 default that GetTankList uses for a missing value.
    List.Add("21")
    List.Add("32")
    List.Add("36")
    List.Add("100")
    Return List
  End Function

  ''' <summary>
  ''' Returns a list of possible He-values
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetHeList() As List(Of String)
    Dim List As New List(Of String)
    List.Add("35")
    List.Add("45")
    List.Add("55")
    List.Add("60")
    List.Add("70")
    Return List
  End Function

  ''' <summary>
  ''' Returns a list of possible PPO2 min-values
  ''' </summary>
  ''' <returns>List of doubles. No unit conversion applied.</returns>
  ''' <remarks></remarks>
  Public Shared Function GetMinPPO2List() As List(Of String)
    Dim List As New List(Of String)
    Dim Val As Double
    ' The upper limit is 0.211 rather than 0.21 so that the Single step rounding still lets the
    ' last value in: 0.12 plus nine steps of 0.01 lands just under 0.21. The result is ten
    ' entries, "0.12" to "0.21".
    For Val = 0.12F To 0.211F Step 0.01F
      List.Add(Val.ToString("0.00"))
    Next
    Return List
  End Function

  ''' <summary>
  ''' Returns a list of possible PPO2 max-values
  ''' </summary>
  ''' <returns>List of doubles. No unit conversion applied.</returns>
  ''' <remarks></remarks>
  Public Shared Function GetMaxPPO2List() As List(Of String)
    Dim List As New List(Of String)
    Dim Val As Double
    ' The loop mixes a Double counter with Single bounds and step. The shown values come from
    ' rounding to one decimal in ToString("0.0"), not from exact sums.
    For Val = 1 To 1.6F Step 0.1F
      List.Add(Val.ToString("0.0"))
    Next
    Return List
  End Function

  ''' <summary>
  ''' Returns a list of supplytypes as string
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetSupplyList() As List(Of String)
    Dim Types As New List(Of String)
    Types.Add("OC")
    Types.Add("SCR")
    Types.Add("CCR")
    Return Types
  End Function

  ''' <summary>
  ''' Returns a sorted list of all trips from the logbook
  ''' </summary>
  ''' <param name="WithEmptyItem">Beside the trips a empty trip object is added at the beginning of the list</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetTripList(ByVal WithEmptyItem As Boolean) As List(Of Trip)
    Dim Trips As New List(Of Trip)
    Dim Command As String
    Dim Row As DataRow

    Command = "SELECT ID, TripName FROM Trip ORDER BY TripName"
    LogDB.LoadData(Command, "Trip")
    ' The empty item is always at index 0, ahead of the sorted trips, so a form can offer "no
    ' trip".
    If WithEmptyItem Then
      Trips.Add(New Trip)
    End If
    For Each Row In LogDB.DBTable.Rows
      Trips.Add(New Trip(Row("ID"), Format.ToNormalString(Row("TripName"))))
    Next

    Return Trips
  End Function

  ''' <summary>
  ''' Returns a sorted list of all shops from the logbook
  ''' </summary>
  ''' <param name="WithEmptyItem">Beside the shops a empty shop object is added at the beginning of the list</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetShopList(ByVal WithEmptyItem As Boolean) As List(Of Shop)
    Dim Shops As New List(Of Shop)
    Dim Command As String
    Dim Row As DataRow

    Command = "SELECT ID, ShopName, ShopType FROM Shop ORDER BY ShopName"
    LogDB.LoadData(Command, "Shop")
    ' The empty item is always at index 0, ahead of the sorted shops, so a form can offer "no
    ' shop".
    If WithEmptyItem Then
      Shops.Add(New Shop)
    End If
    For Each Row In LogDB.DBTable.Rows
      Shops.Add(New Shop(Row("ID"), Format.ToNormalString(Row("ShopName")), Format.ToNormalString(Row("ShopType"))))
    Next

    Return Shops
  End Function

  ''' <summary>
  ''' Returns a list of common and default shoptype descriptions of the logbook
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetShopTypeList() As List(Of String)
    Dim ShopTypes As New List(Of String)
    Dim Command As String
    Dim Row As DataRow

    'Common values
    ShopTypes.Add(lngDLL.LoadText(4584)) 'All
    ShopTypes.Add(lngDLL.LoadText(4585)) 'Unknown
    ShopTypes.Add(lngDLL.LoadText(4513)) 'Divecenter

    Command = "SELECT ShopType FROM Shop GROUP BY ShopType ORDER BY ShopType"
    LogDB.LoadData(Command, "ShopType")
    For Each Row In LogDB.DBTable.Rows
      ShopTypes.Add(Format.ToNormalString(Row("ShopType")))
    Next
    ' After sorting, the default entries no longer stay at the top; they are mixed in with the
    ' stored shop types.
    ShopTypes = RemoveDoubleItems(ShopTypes)
    ShopTypes.Sort()
    Return ShopTypes
  End Function

  Public Shared Function GetDivemasterList() As List(Of String)
    Dim DivemasterTypes As New List(Of String)
    Dim Command As String
    Dim Row As DataRow

    Command = "SELECT Divemaster FROM Logbook GROUP BY Divemaster ORDER BY Divemaster"
    LogDB.LoadData(Command, "Divemaster")
    For Each Row In LogDB.DBTable.Rows
      DivemasterTypes.Add(Format.ToNormalString(Row("Divemaster")))
    Next
    Return DivemasterTypes
  End Function
  Public Shared Function GetBoatList() As List(Of String)
    Dim BoatTypes As New List(Of String)
    Dim Command As String
    Dim Row As DataRow

    Command = "SELECT Boat FROM Logbook GROUP BY Boat ORDER BY Boat"
    LogDB.LoadData(Command, "Boat")
    For Each Row In LogDB.DBTable.Rows
      BoatTypes.Add(Format.ToNormalString(Row("Boat")))
    Next
    Return BoatTypes
  End Function

  ''' <summary>
  ''' Returns a list of unique place difficulty values from logbook
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetPlaceDifficultyList() As List(Of String)
    Dim DifficultyList As New List(Of String)
    Dim Command As String
    Dim Row As DataRow

    Command = "SELECT Difficulty FROM Place GROUP BY Difficulty ORDER BY Difficulty"
    LogDB.LoadData(Command, "Difficulty")
    For Each Row In LogDB.DBTable.Rows
      DifficultyList.Add(Format.ToNormalString(Row("Difficulty")))
    Next

    Return DifficultyList
  End Function

  ''' <summary>
  ''' Returns a list of unique place waternames from logbook
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetPlaceWaterNameList() As List(Of String)
    Dim WaterNameList As New List(Of String)
    Dim Command As String
    Dim Row As DataRow

    Command = "SELECT WaterName FROM Place GROUP BY WaterName ORDER BY WaterName"
    LogDB.LoadData(Command, "WaterName")
    For Each Row In LogDB.DBTable.Rows
      WaterNameList.Add(Format.ToNormalString(Row("WaterName")))
    Next

    Return WaterNameList
  End Function

  ''' <summary>
  ''' Returns a list of city types
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetCityTypeList() As List(Of String)
    Dim List As New List(Of String)

    ' Five consecutive texts followed by one more, in this fixed order.
    For i = 4511 To 4515
      List.Add(lngDLL.LoadText(i))
    Next
    List.Add(lngDLL.LoadText(4576))

    Return List
  End Function

  ''' <summary>
  ''' Returns the list with only unique items
  ''' </summary>
  ''' <param name="List">List of Strings</param>
  ''' <returns>List of Strings</returns>
  ''' <remarks></remarks>
  Public Shared Function RemoveDoubleItems(ByVal List As List(Of String)) As List(Of String)
    ' The dictionary only records which strings have been seen. The first occurrence of each
    ' string is kept, in its original position, so defaults added before database values survive.
    ' Keys compare case-sensitively, so "Calm" and "calm" both stay. ContainsKey throws
    ' ArgumentNullException on a Nothing item.
    Dim Temp As New Dictionary(Of String, String)
    Dim NewList As New List(Of String)

    For Each Item As String In List
      If Temp.ContainsKey(Item) = False Then
        Temp.Add(Item, String.Empty)
        NewList.Add(Item)
      End If
    Next

    Return NewList
  End Function

  ''' <summary>
  ''' Selects which preset range GetPressureList returns. Workpressure is the only type that also
  ''' merges stored values.
  ''' </summary>
  Public Enum ePressureType
    Startpressure
    Endpressure
    Workpressure
  End Enum

End Class
End Namespace
