' Keeps a dive profile as up to five parallel strings of fixed-width, zero-padded digit blocks,
' one block per sample taken every Interval seconds. The five strings hold depth and warning
' flags; temperature, pressure, tank and RBT; two more pressures with heart rate and compass; deco
' times; and ppO2, OTU, CNS and setpoint. The Append overloads encode one sample into a block and
' concatenate it, and the Get readers cut a block back out by index and decode one field.
' CalcValues walks the blocks to derive counts, dive time and min/max/average values, while
' FixZeroValuesAtStart, the SetTankID overloads and the clipboard methods edit or exchange the
' strings in place. Block counts are cached, and GetSeconds, SetTankID, CreateEmptyProfile and
' GetProfileString read that cache, so after changing a string call CalcValues or
' CalcProfilePoints before relying on them.
Option Explicit On
Option Infer Off

Imports System
Imports System.Text

Namespace Logbook
''' <summary>
''' Each profile number 1 to 5 has its own string, block length, cached block count and decoded
''' array. An ID outside that range reads as empty or zero, but writing with such an ID goes to
''' profile 1.
''' </summary>
Public Class ProfileBuilder
    Implements ICloneable


#Region " Klassenvariable "

    ''' <summary>
    ''' Profile 1 blocks are 12 characters: depth in hundredths in positions 1-5, warning flag
    ''' characters in 6-10, zeros after. CreateEmptyProfile sizes profiles 2 to 5 to profile 1's
    ''' block count, so one index addresses the same sample in each.
    ''' </summary>
    Private m_ProfileString1 As String
    ''' <summary>
    ''' Profile 2 blocks are 11 characters: temperature ×10 in positions 1-3, pressure ×10 in 4-7, a
    ''' single tank digit in 8 and RBT in 9-11.
    ''' </summary>
    Private m_ProfileString2 As String
    ''' <summary>
    ''' Profile 3 blocks are 14 characters: two pressures ×10 in positions 1-4 and 5-8, heart rate
    ''' in 9-11 and compass in 12-14.
    ''' </summary>
    Private m_ProfileString3 As String
    ''' <summary>
    ''' Profile 4 blocks are 9 characters: deco time in positions 1-3, stop time in 4-6 and stop
    ''' depth in 7-9, all whole numbers.
    ''' </summary>
    Private m_ProfileString4 As String
    ''' <summary>
    ''' Profile 5 blocks are 19 characters: three ppO2 values ×100 in positions 1-3, 4-6 and 7-9,
    ''' OTU ×10 in 10-13, CNS ×10 in 14-17 and setpoint ×10 in 18-19.
    ''' </summary>
    Private m_ProfileString5 As String

    ''' <summary>
    ''' Decoded values, indexed by field within a block and then by sample. CalcValues resizes all
    ''' five, but fills only row 0 of arrays 1 and 2 (depth and temperature).
    ''' </summary>
    Private m_ProfileArr1(,) As Single = New Single(0, 0) {}
    Private m_ProfileArr2(,) As Single = New Single(0, 0) {}
    Private m_ProfileArr3(,) As Single = New Single(0, 0) {}
    Private m_ProfileArr4(,) As Single = New Single(0, 0) {}
    Private m_ProfileArr5(,) As Single = New Single(0, 0) {}

    ''' <summary>
    ''' Seconds between samples. GetSeconds multiplies it by the sample number, CalcValues divides
    ''' the product by 60 to get minutes, and the constructors and paste assign it without the
    ''' property's lower bound.
    ''' </summary>
    Private m_Interval As Integer

    Private m_DecoDive As Boolean

    ''' <summary>
    ''' Characters per block for each profile, fixed by the parameterless constructor and never
    ''' changed afterwards. Every Mid and Substring offset in the class is built from these widths.
    ''' </summary>
    Private m_BlockLength1 As Integer
    Private m_BlockLength2 As Integer
    Private m_BlockLength3 As Integer
    Private m_BlockLength4 As Integer
    Private m_BlockLength5 As Integer

    ''' <summary>
    ''' Cached block counts, each the string length divided by the block length. They go stale
    ''' whenever a string changes and are refreshed only by CalcValues, CalcProfilePoints and the
    ''' Get readers of the matching profile; GetTankID also refreshes profile 1.
    ''' </summary>
    Private m_ProfilePoints1 As Long
    Private m_ProfilePoints2 As Long
    Private m_ProfilePoints3 As Long
    Private m_ProfilePoints4 As Long
    Private m_ProfilePoints5 As Long

    ' Maxima und Minima der einzelnen Werte-Typen (allg. Berechnete Werte)
    Private m_MaxDepth As Single
    ''' <summary>
    ''' Sum of all profile 1 depths during the scan, divided by the block count at the end of it; it
    ''' stays 0 when profile 1 has no blocks.
    ''' </summary>
    Private m_AvgDepth As Single
    ''' <summary>
    ''' Minutes, from the block count of the first non-empty profile (in order 1 to 5) times the
    ''' interval, divided by 60.
    ''' </summary>
    Private m_DiveTime As Single

    ''' <summary>
    ''' Filled by CalcValues from profile 2. When profile 2 has no blocks, all of these are set to 0
    ''' rather than to the scan's starting sentinels.
    ''' </summary>
    Private m_MinTemp As Single
    Private m_MaxTemp As Single
    Private m_AvgTemp As Single

    ''' <summary>
    ''' Read from positions 4-7 of profile 2 in tenths, the same scaling Append2 writes.
    ''' </summary>
    Private m_MinPress1 As Single
    Private m_MaxPress1 As Single

    ''' <summary>
    ''' Read from positions 1-4 (MinPress2/MaxPress2) and 5-8 (MinPress3/MaxPress3) of profile 3,
    ''' both in tenths.
    ''' </summary>
    Private m_MinPress2 As Single
    Private m_MaxPress2 As Single

    Private m_MinPress3 As Single
    Private m_MaxPress3 As Single

    ''' <summary>
    ''' Whole numbers from positions 9-11 of profile 2.
    ''' </summary>
    Private m_MinRBT As Single
    Private m_MaxRBT As Single

    ''' <summary>
    ''' Whole numbers from positions 9-11 of profile 3.
    ''' </summary>
    Private m_MinHeartRate As Single
    Private m_MaxHeartRate As Single


    ''' <summary>
    ''' Deco and stop times are whole numbers from positions 1-3 and 4-6 of profile 4.
    ''' </summary>
    Private m_MinDecoTime As Single
    Private m_MaxDecoTime As Single

    Private m_MinStopTime As Single
    Private m_MaxStopTime As Single

    ''' <summary>
    ''' OTU and CNS come from positions 10-13 and 14-17 of profile 5, in tenths rounded to one
    ''' place.
    ''' </summary>
    Private m_MinOTU As Single
    Private m_MaxOTU As Single

    Private m_MinCNS As Single
    Private m_MaxCNS As Single

    ''' <summary>
    ''' Distinct tank numbers passed to the Append2 overloads, in first-seen order; the two
    ''' overloads that take no tank add 0. Changes made by SetTankID are not recorded here.
    ''' </summary>
    Private m_TankIDs As New Generic.List(Of Integer)

#End Region

#Region " Eigenschaften "

    ''' <summary>
    ''' Default indexer over the five strings. Reading an ID outside 1-5 gives an empty string,
    ''' while writing one replaces profile 1, the same fallback AppendProfile uses. Setting a string
    ''' does not recount its blocks.
    ''' </summary>
    Default Public Property ProfileString(ByVal ProfileID As Integer) As String
        Get
            Select Case ProfileID
                Case 1
                    Return m_ProfileString1
                Case 2
                    Return m_ProfileString2
                Case 3
                    Return m_ProfileString3
                Case 4
                    Return m_ProfileString4
                Case 5
                    Return m_ProfileString5
                Case Else
                    Return ""
            End Select
        End Get
        Set(ByVal Value As String)
            Select Case ProfileID
                Case 1
                    m_ProfileString1 = Value
                Case 2
                    m_ProfileString2 = Value
                Case 3
                    m_ProfileString3 = Value
                Case 4
                    m_ProfileString4 = Value
                Case 5
                    m_ProfileString5 = Value
                Case Else
                    m_ProfileString1 = Value
            End Select
        End Set
    End Property

    Public Property Interval() As Integer
        Get
            Return (m_Interval)
        End Get
        Set(ByVal TimeValue As Integer)
            ' Values below 1 are stored as 1, so interval arithmetic set through this property
            ' never sees zero or a negative number.
            If TimeValue >= 1 Then
                m_Interval = TimeValue
            Else
                m_Interval = 1
            End If
        End Set
    End Property

    Public Property DecoDive() As Boolean
        Get
            Return (m_DecoDive)
        End Get
        Set(ByVal Value As Boolean)
            m_DecoDive = Value
        End Set
    End Property

    ''' <summary>
    ''' Checks profile 1 only; the overload below takes a profile ID.
    ''' </summary>
    ReadOnly Property ProfileAvailable() As Boolean
        Get
            Return (m_ProfileString1.Length > 0)
        End Get
    End Property

    ReadOnly Property ProfileAvailable(ByVal ProfileID As Integer) As Boolean
        Get
            ' Any ID outside 1-5 reports False.
            Select Case ProfileID
                Case 1
                    Return (m_ProfileString1.Length > 0)
                Case 2
                    Return (m_ProfileString2.Length > 0)
                Case 3
                    Return (m_ProfileString3.Length > 0)
                Case 4
                    Return (m_ProfileString4.Length > 0)
                Case 5
                    Return (m_ProfileString5.Length > 0)
                Case Else
                    Return False
            End Select
        End Get
    End Property

#End Region

#Region "Read-Only-Eigenschaften"

    ''' <summary>
    ''' Returns the cached counts, which reflect the strings as of the last recount rather than
    ''' their current text. Any ID outside 1-5 gives 0.
    ''' </summary>
    ReadOnly Property ProfilePoints(ByVal ProfileID As Integer) As Long
        Get
            Select Case ProfileID
                Case 1
                    Return m_ProfilePoints1
                Case 2
                    Return m_ProfilePoints2
                Case 3
                    Return m_ProfilePoints3
                Case 4
                    Return m_ProfilePoints4
                Case 5
                    Return m_ProfilePoints5
                Case Else
                    Return 0
            End Select
        End Get
    End Property

    ''' <summary>
    ''' The widths are 12, 11, 14, 9 and 19 for profiles 1 to 5. Any other ID gives 0, which makes
    ''' GetProfileString start at offset 0 for such an ID.
    ''' </summary>
    Public ReadOnly Property BlockLength(ByVal ProfileID As Integer) As Integer
        Get
            Select Case ProfileID
                Case 1
                    Return m_BlockLength1
                Case 2
                    Return m_BlockLength2
                Case 3
                    Return m_BlockLength3
                Case 4
                    Return m_BlockLength4
                Case 5
                    Return m_BlockLength5
                Case Else
                    Return 0
            End Select
        End Get
    End Property

    ''' <summary>
    ''' These min/max properties report what the last CalcValues found. They are 0 for a profile
    ''' that had no blocks at that time, and they keep those results until CalcValues runs again.
    ''' </summary>
    ReadOnly Property MinRBT() As Single
        Get
            Return (m_MinRBT)
        End Get
    End Property

    ReadOnly Property MaxRBT() As Single
        Get
            Return (m_MaxRBT)
        End Get
    End Property

    ReadOnly Property MinHeartRate() As Single
        Get
            Return (m_MinHeartRate)
        End Get
    End Property

    ReadOnly Property MaxHeartRate() As Single
        Get
            Return (m_MaxHeartRate)
        End Get
    End Property

    ReadOnly Property MinDecoTime() As Single
        Get
            Return (m_MinDecoTime)
        End Get
    End Property

    ReadOnly Property MaxDecoTime() As Single
        Get
            Return (m_MaxDecoTime)
        End Get
    End Property

    ReadOnly Property MinStopTime() As Single
        Get
            Return (m_MinStopTime)
        End Get
    End Property

    ReadOnly Property MaxStopTime() As Single
        Get
            Return (m_MaxStopTime)
        End Get
    End Property

    ReadOnly Property MinOTU() As Single
        Get
            Return (m_MinOTU)
        End Get
    End Property

    ReadOnly Property MaxOTU() As Single
        Get
            Return (m_MaxOTU)
        End Get
    End Property

    ReadOnly Property MinCNS() As Single
        Get
            Return (m_MinCNS)
        End Get
    End Property

    ReadOnly Property MaxCNS() As Single
        Get
            Return (m_MaxCNS)
        End Get
    End Property

    ''' <summary>
    ''' Returns the list instance itself, not a copy. Changes made by a caller show up here, and
    ''' Clear empties the list the caller holds.
    ''' </summary>
    ReadOnly Property TankIDs() As Generic.List(Of Integer)
        Get
            Return (m_TankIDs)
        End Get
    End Property

#End Region

#Region " Konstruktoren "

    ''' <summary>
    ''' Sets each block width, starts every profile empty and gives each array one sample column, so
    ''' later ReDim calls and reads always find a defined width. The interval field stays 0 here
    ''' because the property setter is not used.
    ''' </summary>
    Public Sub New()
        m_BlockLength1 = 12
        m_ProfileString1 = ""
        ' VB upper bounds are inclusive, so a block length of 12 gives rows 0-11 and a single
        ' column 0.
        ReDim m_ProfileArr1(m_BlockLength1 - 1, 0)

        m_BlockLength2 = 11
        m_ProfileString2 = ""
        ReDim m_ProfileArr2(m_BlockLength2 - 1, 0)

        m_BlockLength3 = 14
        m_ProfileString3 = ""
        ReDim m_ProfileArr3(m_BlockLength3 - 1, 0)

        m_BlockLength4 = 9
        m_ProfileString4 = ""
        ReDim m_ProfileArr4(m_BlockLength4 - 1, 0)

        m_BlockLength5 = 19
        m_ProfileString5 = ""
        ReDim m_ProfileArr5(m_BlockLength5 - 1, 0)

    End Sub

    ''' <summary>
    ''' Runs the parameterless constructor first so block widths exist before any text is stored.
    ''' The interval goes straight into the field, without the minimum of 1 the property applies,
    ''' and profiles not passed stay empty.
    ''' </summary>
    Public Sub New(ByVal ProfileInt As Integer, ByVal Profile1 As String)
        ' Init vars
        Me.New()
        m_Interval = ProfileInt
        m_ProfileString1 = Profile1
    End Sub

    ''' <summary>
    ''' The same pattern with two profiles; the overloads that follow add profiles 3, 4 and 5 in
    ''' order.
    ''' </summary>
    Public Sub New(ByVal ProfileInt As Integer, ByVal Profile1 As String, ByVal Profile2 As String)
        Me.New()
        m_Interval = ProfileInt
        m_ProfileString1 = Profile1
        m_ProfileString2 = Profile2
    End Sub

    Public Sub New(ByVal ProfileInt As Integer, ByVal Profile1 As String, ByVal Profile2 As String, ByVal Profile3 As String)
        Me.New()
        m_Interval = ProfileInt
        m_ProfileString1 = Profile1
        m_ProfileString2 = Profile2
        m_ProfileString3 = Profile3
    End Sub

    Public Sub New(ByVal ProfileInt As Integer, ByVal Profile1 As String, ByVal Profile2 As String, ByVal Profile3 As String, ByVal Profile4 As String)
        Me.New()
        m_Interval = ProfileInt
        m_ProfileString1 = Profile1
        m_ProfileString2 = Profile2
        m_ProfileString3 = Profile3
        m_ProfileString4 = Profile4
    End Sub

    Public Sub New(ByVal ProfileInt As Integer, ByVal Profile1 As String, ByVal Profile2 As String, ByVal Profile3 As String, ByVal Profile4 As String, ByVal Profile5 As String)
        Me.New()
        m_Interval = ProfileInt
        m_ProfileString1 = Profile1
        m_ProfileString2 = Profile2
        m_ProfileString3 = Profile3
        m_ProfileString4 = Profile4
        m_ProfileString5 = Profile5
    End Sub

#End Region

#Region " Methoden "

    ''' <summary>
    ''' Shallow member copy. Profile text changes only by reassigning the fields, so later edits to
    ''' one object's strings do not reach the other. The clone and the original do share the same
    ''' TankIDs list and the same decoded arrays until one of them resizes its arrays.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.MemberwiseClone()
    End Function

    ''' <summary>
    ''' Recounts blocks, derives dive time, resizes the decoded arrays, then scans each profile once
    ''' for maxima, minima and, for depth and temperature, averages. Each field is parsed with CDbl
    ''' or CSng, so every scanned range must contain digits. Text that does not convert throws part
    ''' way through, leaving the later statistics as they were.
    ''' </summary>
    Public Sub CalcValues()
        ' Profilgröße Profile auf Blöcke verteilen
        m_ProfilePoints1 = CLng(Len(m_ProfileString1) / m_BlockLength1)
        ' The division is floating point and CLng rounds to the nearest integer with ties to even.
        ' 36 characters of 12-wide blocks give exactly 3 blocks, while 30 characters give 2.5 and
        ' so 2, so lengths are expected to be whole multiples of the width.
        m_ProfilePoints2 = CLng(Len(m_ProfileString2) / m_BlockLength2)
        m_ProfilePoints3 = CLng(Len(m_ProfileString3) / m_BlockLength3)
        m_ProfilePoints4 = CLng(Len(m_ProfileString4) / m_BlockLength4)
        m_ProfilePoints5 = CLng(Len(m_ProfileString5) / m_BlockLength5)

        ' Ermitteln der Tauchzeit mit Hilfe der Anzahl der Messpunkte und der Distanz der Messpunkte
        If m_ProfilePoints1 > 0 Then
            ' Example: 600 profile 1 blocks at a 2-second interval give 1200 s, stored as 20
            ' minutes. If every profile is empty, the dive time keeps its previous value.
            m_DiveTime = CSng((m_ProfilePoints1 * m_Interval) / 60)
        ElseIf m_ProfilePoints2 > 0 Then
            m_DiveTime = CSng((m_ProfilePoints2 * m_Interval) / 60)
        ElseIf m_ProfilePoints3 > 0 Then
            m_DiveTime = CSng((m_ProfilePoints3 * m_Interval) / 60)
        ElseIf m_ProfilePoints4 > 0 Then
            m_DiveTime = CSng((m_ProfilePoints4 * m_Interval) / 60)
        ElseIf m_ProfilePoints5 > 0 Then
            m_DiveTime = CSng((m_ProfilePoints5 * m_Interval) / 60)
        End If

        ' Profil-Array dimensionieren
        ReDim m_ProfileArr1(m_BlockLength1 - 1, CInt(m_ProfilePoints1 - 1))
        ' With zero blocks the upper bound is -1, which gives an empty second dimension instead of
        ' an error. ReDim without Preserve also discards earlier decoded values in all five
        ' arrays.
        ReDim m_ProfileArr2(m_BlockLength2 - 1, CInt(m_ProfilePoints2 - 1))
        ReDim m_ProfileArr3(m_BlockLength3 - 1, CInt(m_ProfilePoints3 - 1))
        ReDim m_ProfileArr4(m_BlockLength4 - 1, CInt(m_ProfilePoints4 - 1))
        ReDim m_ProfileArr5(m_BlockLength5 - 1, CInt(m_ProfilePoints5 - 1))

        Dim i As Long
        Dim Value As Single
        Dim CurrentBlock As String
        Dim Start As Long

        ' Tiefe ermitteln
        Start = 1
        ' Depth is the first five characters divided by 100, so '01234' gives 12.34. The maximum
        ' can start at 0 because Append1 clamps depth to non-negative values.
        m_MaxDepth = 0
        m_AvgDepth = 0
        For i = 1 To m_ProfilePoints1
            ' Start is 1-based for Mid and moves to i × width + 1 at the end of each pass. Pass i
            ' therefore reads characters (i-1)×12+1 to i×12, e.g. 13-24 for the second block.
            CurrentBlock = Mid(m_ProfileString1, CInt(Start), m_BlockLength1)
            Value = CSng(Math.Round(CDbl(Mid(CurrentBlock, 1, 5)) / 100, 2))
            If Value > m_MaxDepth Then
                m_MaxDepth = Value
            End If
            m_AvgDepth += Value
            m_ProfileArr1(0, CInt(i - 1)) = Value
            Start = i * m_BlockLength1 + 1
        Next
        ' The guard avoids a division by zero on an empty profile 1, leaving the average at 0.
        If m_ProfilePoints1 > 0 Then m_AvgDepth = CSng(m_AvgDepth / m_ProfilePoints1)

        ' Temperatur, Luftdruck und RBT ermitteln
        Start = 1
        ' The minima start at or above the largest value each field can hold: three digits over 10
        ' is at most 99.9, four digits over 10 at most 999.9, and three whole digits at most 999.
        ' The first block therefore always sets them.
        If m_ProfilePoints2 > 0 Then
            m_MaxTemp = 0
            m_MinTemp = 100
            m_AvgTemp = 0
            m_MaxPress1 = 0
            m_MinPress1 = 9999
            m_MaxRBT = 0
            m_MinRBT = 999
        Else
            m_MaxTemp = 0
            m_MinTemp = 0
            m_AvgTemp = 0
            m_MaxPress1 = 0
            m_MinPress1 = 0
            m_MaxRBT = 0
            m_MinRBT = 0
        End If
        For i = 1 To m_ProfilePoints2
            ' Example block '18520032045': temperature '185' gives 18.5 and pressure '2003' gives
            ' 200.3. RBT is read as the whole number 45 from positions 9-11, skipping the tank
            ' digit at 8.
            CurrentBlock = Mid(m_ProfileString2, CInt(Start), m_BlockLength2)

            ' Temperatur
            Value = CSng(Math.Round(CDbl(Mid(CurrentBlock, 1, 3)) / 10, 2))
            If Value > m_MaxTemp Then
                m_MaxTemp = Value
            End If
            If Value < m_MinTemp Then
                m_MinTemp = Value
            End If
            m_AvgTemp += Value
            ' Only temperature is kept per sample; pressure and RBT feed only the min/max values.
            m_ProfileArr2(0, CInt(i - 1)) = Value

            ' Luftdruck
            Value = CSng(Math.Round(CDbl(Mid(CurrentBlock, 4, 4)) / 10, 2))
            If Value > m_MaxPress1 Then
                m_MaxPress1 = Value
            End If
            If Value < m_MinPress1 Then
                m_MinPress1 = Value
            End If

            ' Remaining Bottom Time (Restzeit)
            Value = CSng(Mid(CurrentBlock, 9, 3))
            If Value > m_MaxRBT Then
                m_MaxRBT = Value
            End If
            If Value < m_MinRBT Then
                m_MinRBT = Value
            End If

            Start = i * m_BlockLength2 + 1
        Next

        ' Same zero-block guard as for depth, leaving the average temperature at 0.
        If m_ProfilePoints2 > 0 Then m_AvgTemp = CSng(m_AvgTemp / m_ProfilePoints2)

        ' Eigenschaften Flasendruck und Pulsfrequenz initialisieren
        Start = 1
        ' Same sentinel scheme as profile 2; profile 3 has no average and does not scan the
        ' compass field.
        If m_ProfilePoints3 > 0 Then
            m_MaxPress2 = 0
            m_MinPress2 = 9999
            m_MaxPress3 = 0
            m_MinPress3 = 9999
            m_MaxHeartRate = 0
            m_MinHeartRate = 999
        Else
            m_MaxPress2 = 0
            m_MinPress2 = 0
            m_MaxPress3 = 0
            m_MinPress3 = 0
            m_MaxHeartRate = 0
            m_MinHeartRate = 0
        End If
        For i = 1 To m_ProfilePoints3
            CurrentBlock = Mid(m_ProfileString3, CInt(Start), m_BlockLength3)

            ' Both pressures are tenths, so '0950' gives 95.0 and '2003' gives 200.3.
            Value = CSng(Math.Round(CDbl(Mid(CurrentBlock, 1, 4)) / 10, 2))
            If Value > m_MaxPress2 Then
                m_MaxPress2 = Value
            End If
            If Value < m_MinPress2 Then
                m_MinPress2 = Value
            End If

            Value = CSng(Math.Round(CDbl(Mid(CurrentBlock, 5, 4)) / 10, 2))
            If Value > m_MaxPress3 Then
                m_MaxPress3 = Value
            End If
            If Value < m_MinPress3 Then
                m_MinPress3 = Value
            End If

            ' Heart rate
            Value = CSng(Mid(CurrentBlock, 9, 3))
            If Value > m_MaxHeartRate Then
                m_MaxHeartRate = Value
            End If
            If Value < m_MinHeartRate Then
                m_MinHeartRate = Value
            End If
            Start = i * m_BlockLength3 + 1
        Next

        ' Deco
        Start = 1
        ' Deco and stop times are taken as whole numbers from positions 1-3 and 4-6; the stop
        ' depth in 7-9 is not scanned here.
        If m_ProfilePoints4 > 0 Then
            m_MaxDecoTime = 0
            m_MinDecoTime = 999
            m_MaxStopTime = 0
            m_MinStopTime = 999
        Else
            m_MaxDecoTime = 0
            m_MinDecoTime = 0
            m_MaxStopTime = 0
            m_MinStopTime = 0
        End If
        For i = 1 To m_ProfilePoints4
            CurrentBlock = Mid(m_ProfileString4, CInt(Start), m_BlockLength4)

            Value = CSng(Mid(CurrentBlock, 1, 3))
            If Value > m_MaxDecoTime Then
                m_MaxDecoTime = Value
            End If
            If Value < m_MinDecoTime Then
                m_MinDecoTime = Value
            End If

            Value = CSng(Mid(CurrentBlock, 4, 3))
            If Value > m_MaxStopTime Then
                m_MaxStopTime = Value
            End If
            If Value < m_MinStopTime Then
                m_MinStopTime = Value
            End If
            Start = i * m_BlockLength4 + 1
        Next

        ' CCR
        Start = 1
        ' Only OTU and CNS are scanned. The ppO2 values and the setpoint in profile 5 are read
        ' solely through GetPPO2 and GetSetpoint.
        If m_ProfilePoints5 > 0 Then
            m_MaxOTU = 0
            m_MinOTU = 9999
            m_MaxCNS = 0
            m_MinCNS = 9999
        Else
            m_MaxOTU = 0
            m_MinOTU = 0
            m_MaxCNS = 0
            m_MinCNS = 0
        End If
        For i = 1 To m_ProfilePoints5
            CurrentBlock = Mid(m_ProfileString5, CInt(Start), m_BlockLength5)

            ' OTU
            Value = CSng(Math.Round(CDbl(Mid(CurrentBlock, 10, 4)) / 10, 1))
            If Value > m_MaxOTU Then
                m_MaxOTU = Value
            End If
            If Value < m_MinOTU Then
                m_MinOTU = Value
            End If

            ' CNS
            Value = CSng(Math.Round(CDbl(Mid(CurrentBlock, 14, 4)) / 10, 1))
            If Value > m_MaxCNS Then
                m_MaxCNS = Value
            End If
            If Value < m_MinCNS Then
                m_MinCNS = Value
            End If
            Start = i * m_BlockLength5 + 1
        Next
    End Sub

    ''' <summary>
    ''' Recounts only, with the same rounding as CalcValues. It does not touch dive time, arrays or
    ''' statistics, so it is the cheap way to refresh ProfilePoints, GetSeconds and SetTankID after
    ''' editing text.
    ''' </summary>
    Public Sub CalcProfilePoints()
        ' Profilgröße Profile auf Blöcke verteilen
        m_ProfilePoints1 = CLng(Len(m_ProfileString1) / m_BlockLength1)
        m_ProfilePoints2 = CLng(Len(m_ProfileString2) / m_BlockLength2)
        m_ProfilePoints3 = CLng(Len(m_ProfileString3) / m_BlockLength3)
        m_ProfilePoints4 = CLng(Len(m_ProfileString4) / m_BlockLength4)
        m_ProfilePoints5 = CLng(Len(m_ProfileString5) / m_BlockLength5)
    End Sub

    ''' <summary>
    ''' Empties all five profiles and the tank list and sets the interval to 1. The cached block
    ''' counts, dive time and min/max values keep their old numbers until CalcValues or
    ''' CalcProfilePoints runs.
    ''' </summary>
    Public Sub Clear()
        m_ProfileString1 = ""
        ReDim m_ProfileArr1(m_BlockLength1 - 1, 0)
        m_ProfileString2 = ""
        ReDim m_ProfileArr2(m_BlockLength2 - 1, 0)
        m_ProfileString3 = ""
        ReDim m_ProfileArr3(m_BlockLength3 - 1, 0)
        m_ProfileString4 = ""
        ReDim m_ProfileArr4(m_BlockLength4 - 1, 0)
        m_ProfileString5 = ""
        ReDim m_ProfileArr5(m_BlockLength5 - 1, 0)

        m_Interval = 1

        m_TankIDs.Clear()
    End Sub

#Region " Methoden zum Aufbau des Profils bei Input "

    ''' <summary>
    ''' Fills zero readings from real ones. Profile 2 is walked from its last block to its first,
    ''' and each '000' temperature or '0000' pressure takes the nearest later non-zero value, so
    ''' 000,000,185,190 becomes 185,185,185,190. Zeros after the last non-zero reading stay zero.
    ''' Profile 4 gets its earliest non-zero deco time copied into every block before it.
    ''' </summary>
    Public Sub FixZeroValuesAtStart()
        ' Throw away wrong values

        Dim j As Long
        Dim k As Long
        Dim Field As String
        Dim StoreTempLast As String = ""
        Dim StorePresLast As String = ""
        If m_ProfileString2.Length > 0 Then
            ' Substring offsets are 0-based while the Mid statement is 1-based, hence j for
            ' reading and j + 1 for writing the same field. Starting at Length - 11 lands on block
            ' boundaries only when the length is a whole multiple of 11.
            For j = m_ProfileString2.Length - m_BlockLength2 To 0 Step -m_BlockLength2
                Field = m_ProfileString2.Substring(CInt(j), 3)
                ' While StoreTempLast is empty (the last block) or '000' (a trailing zero),
                ' nothing is replaced, so zeros are only ever filled from a real reading. A filled
                ' field does not update StoreTempLast, so a whole run of zeros takes the same
                ' value.
                If StoreTempLast <> "" AndAlso
                   StoreTempLast <> "000" AndAlso
                   Field = "000" Then
                    Mid(m_ProfileString2, CInt(j + 1), 3) = StoreTempLast
                Else
                    StoreTempLast = Field
                End If

                ' Pressure sits at 0-based offsets 3-6, i.e. Mid positions 4-7, matching Append2's
                ' layout.
                Field = m_ProfileString2.Substring(CInt(j + 3), 4)
                If StorePresLast <> "" AndAlso
                   StorePresLast <> "0000" AndAlso
                   Field = "0000" Then
                    Mid(m_ProfileString2, CInt(j + 4), 4) = StorePresLast
                Else
                    StorePresLast = Field
                End If
            Next
        End If

        If m_ProfileString4.Length > 0 Then
            For j = 0 To m_ProfileString4.Length - m_BlockLength4 Step m_BlockLength4 'Start At the beginning!!!
                ' When a non-zero deco time is found, the inner loop writes it from that block
                ' back to block 0 and the outer loop ends. If every deco time is '000', nothing
                ' changes.
                Field = m_ProfileString4.Substring(CInt(j), 3)
                If Field <> "000" Then
                    For k = j To 0 Step -m_BlockLength4
                        Mid(m_ProfileString4, CInt(k + 1), 3) = Field
                    Next
                    Exit For
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Concatenates without checking width, so each call must pass exactly one block for that
    ''' profile or every later offset shifts. IDs outside 1-5 go to profile 1.
    ''' </summary>
    Private Sub AppendProfile(ByVal NewEntry As String, Optional ByVal ProfileID As Integer = 1)
        Select Case ProfileID
            Case 1
                m_ProfileString1 &= NewEntry
            Case 2
                m_ProfileString2 &= NewEntry
            Case 3
                m_ProfileString3 &= NewEntry
            Case 4
                m_ProfileString4 &= NewEntry
            Case 5
                m_ProfileString5 &= NewEntry
            Case Else
                m_ProfileString1 &= NewEntry
        End Select
    End Sub


    ''' <summary>
    ''' Leerer Proifleinstring
    ''' </summary>
    Public Sub Append1()
        Dim ch As Char = "0"c
        Dim sb As New StringBuilder()

        ' A block of twelve zeros, meaning depth 0 with every flag character '0'.
        sb.Append(ch, m_BlockLength1)
        AppendProfile(sb.ToString, 1)
    End Sub

    ''' <summary>
    ''' Tiefe des Tauchganges
    ''' </summary>
    ''' <param name="Depth"></param>
    Public Sub Append1(ByVal Depth As Single)
        Dim ch As Char = "0"c
        Dim sb As New StringBuilder()

        If Depth < 0 Then : Depth = 0 : End If
        ' Depth in hundredths with five digits and no decimals, so 12.34 becomes '01234'. A depth
        ' of 1000 or more formats to six digits and so makes a longer block.
        sb.Append((Depth * 100).ToString("00000"))
        ' Zero-fills positions 6-12 so the block is exactly 12 characters.
        sb.Append(ch, m_BlockLength1 - 5)
        AppendProfile(sb.ToString, 1)
    End Sub

    ''' <summary>
    ''' Tiefe des Tauchganges und Warnungsflags
    ''' </summary>
    ''' <param name="Depth"></param>
    ''' <param name="WarningFlags"></param>
    Public Sub Append1(ByVal Depth As Single, ByVal WarningFlags As String)
        Dim ch As Char = "0"c
        Dim sb As New StringBuilder()

        If Depth < 0 Then : Depth = 0 : End If
        sb.Append((Depth * 100).ToString("00000"))
        ' Copies the first five characters of the flag text into positions 6-10, so the text needs
        ' at least five characters. Padding is then counted from the builder's current length up
        ' to 12.
        sb.Append(WarningFlags.Substring(0, 5))
        sb.Append(ch, m_BlockLength1 - sb.Length)
        AppendProfile(sb.ToString, 1)
    End Sub

    ''' <summary>
    ''' Tiefe des Tauchganges und Warnungsflags
    ''' </summary>
    ''' <param name="Depth"></param>
    ''' <param name="WarningFlags"></param>
    Public Sub Append1(ByVal Depth As Single, ByVal WarningFlags As WarningFlags)
        Dim ch As Char = "0"c
        Dim sb As New StringBuilder()

        If Depth < 0 Then : Depth = 0 : End If
        sb.Append((Depth * 100).ToString("00000"))
        ' Appends the flag object's string form, then pads from whatever length the builder has
        ' reached up to the block width.
        sb.Append(WarningFlags.ToString)
        sb.Append(ch, m_BlockLength1 - sb.Length)
        AppendProfile(sb.ToString, 1)
    End Sub

    ''' <summary>
    ''' Leerer Temperaturstring
    ''' </summary>
    Public Sub Append2()
        Dim ch As Char = "0"c
        Dim sb As New StringBuilder()

        ' Eleven zeros: temperature, pressure, tank digit and RBT are all 0.
        sb.Append(ch, m_BlockLength2)
        AppendProfile(sb.ToString, 2)

        ' The empty block's tank digit is 0, so tank 0 is recorded.
        If Not m_TankIDs.Contains(0) Then m_TankIDs.Add(0)
    End Sub

    ''' <summary>
    ''' Wassertemperatur
    ''' </summary>
    ''' <param name="Temp">in °C</param>
    Public Sub Append2(ByVal Temp As Single)
        Dim ch As Char = "0"c
        Dim sb As New StringBuilder()

        If Temp < 0 Then : Temp = 0 : End If
        ' Temperature in tenths with three digits, so 18.5 gives '185'. Negative values were
        ' clamped to 0 above; the other eight positions, including the tank digit, are zeros.
        sb.Append((Temp * 10).ToString("000"))
        sb.Append(ch, m_BlockLength2 - 3)
        AppendProfile(sb.ToString, 2)

        ' The tank digit was left as '0', so tank 0 is recorded as with the empty overload.
        If Not m_TankIDs.Contains(0) Then m_TankIDs.Add(0)
    End Sub

    ''' <summary>
    ''' Wassertemperatur, Flaschendruck, Tank-ID und Restzeit des aktiveren Tanks
    ''' </summary>
    ''' <param name="Temp">Temperatur in °C</param>
    ''' <param name="Pres">Flaschendruck in bar</param>
    ''' <param name="Tank">Aktiver Tank</param>
    ''' <param name="RBT">Restzeit in Minuten</param>
    Public Sub Append2(ByVal Temp As Single, _
                       ByVal Pres As Single, _
                       ByVal Tank As Integer, _
                       ByVal RBT As Integer)

        If Temp < 0 Then Temp = 0
        If Pres < 0 Then Pres = 0
        If RBT < 0 Then RBT = 0

        Dim TankString As String
        ' Each field is left-padded with zeros and then cut from the right to its width, so
        ' oversized values lose leading digits, e.g. RBT 1234 is stored as '234'. Example: 18.5,
        ' 200.3, tank 2 and RBT 45 give '185', '2003', '2', '045' = '18520032045'.
        TankString = Right(("000" & CStr(CInt(Math.Round(Temp, 1) * 10))), 3)
        TankString &= Right(("0000" & CStr(CInt(Math.Round(Pres, 1) * 10))), 4)
        ' Only the last digit of the tank number fits, so tank 12 is written as '2' while TankIDs
        ' records 12.
        TankString &= Right(("0" & CStr(Tank)), 1)
        TankString &= Right(("000" & CStr(RBT)), 3)
        AppendProfile(TankString, 2)

        ' Each tank is listed once, in the order it first appears.
        If Not m_TankIDs.Contains(Tank) Then m_TankIDs.Add(Tank)
    End Sub

    ''' <summary>
    ''' Erstellt leeren Proifle3 Eintrag
    ''' </summary>
    Public Sub Append3()
        Dim ch As Char = "0"c
        Dim sb As New StringBuilder()

        ' Fourteen zeros: both pressures, heart rate and compass are 0.
        sb.Append(ch, m_BlockLength3)
        AppendProfile(sb.ToString, 3)
    End Sub

    ''' <summary>
    ''' Druck neuer Flasche, Restdruck, HeartRate und Kompassrichtung
    ''' </summary>
    ''' <param name="Pres2"></param>
    ''' <param name="Pres3"></param>
    ''' <param name="HeartR"></param>
    ''' <param name="Comp"></param>
    Public Sub Append3(ByVal Pres2 As Single, _
                       ByVal Pres3 As Single, _
                       ByVal HeartR As Integer, _
                       ByVal Comp As Integer)

        Dim PHCString As String
        ' Pressures in tenths with four digits each ('0950' for 95.0), then heart rate and compass
        ' as three whole digits. As in Append2, oversized values keep only their right-most
        ' digits.
        PHCString = Right(("0000" & CStr(CInt(Math.Round(Pres2, 1) * 10))), 4)
        PHCString &= Right(("0000" & CStr(CInt(Math.Round(Pres3, 1) * 10))), 4)
        PHCString &= Right(("000" & CStr(HeartR)), 3)
        PHCString &= Right(("000" & CStr(Comp)), 3)

        AppendProfile(PHCString, 3)
    End Sub


    ''' <summary>
    ''' Erstellt leeren Profile4 Eintrag
    ''' </summary>
    Public Sub Append4()
        Dim ch As Char = "0"c
        Dim sb As New StringBuilder()

        ' Nine zeros: deco time, stop time and stop depth are all 0.
        sb.Append(ch, m_BlockLength4)
        AppendProfile(sb.ToString, 4)
    End Sub

    ''' <summary>
    ''' Dekozeit
    ''' </summary>
    ''' <param name="DecoTime"></param>
    Public Sub Append4(ByVal DecoTime As Integer)
        Dim ch As Char = "0"c
        Dim sb As New StringBuilder()

        If DecoTime < 0 Then : DecoTime = 0 : End If
        ' Deco time goes in positions 1-3, and six zeros follow for stop time and stop depth.
        sb.Append(Right(("000" & CStr(DecoTime)), 3))
        sb.Append(ch, m_BlockLength4 - 3)
        AppendProfile(sb.ToString, 4)
    End Sub

    ''' <summary>
    ''' Dekozeit, Stop-Zeit und Stop-Tiefe
    ''' </summary>
    ''' <param name="DecoTime"></param>
    ''' <param name="StopTime"></param>
    ''' <param name="StopDepth"></param>
    Public Sub Append4(ByVal DecoTime As Integer, _
                       ByVal StopTime As Integer, _
                       ByVal StopDepth As Integer)

        If DecoTime < 0 Then DecoTime = 0
        If StopTime < 0 Then StopTime = 0
        If StopDepth < 0 Then StopDepth = 0

        Dim PDPTString As String
        ' Three three-digit whole-number fields, so 5, 2 and 6 become '005002006'.
        PDPTString = Right(("000" & CStr(DecoTime)), 3)
        PDPTString &= Right(("000" & CStr(StopTime)), 3)
        PDPTString &= Right(("000" & CStr(StopDepth)), 3)
        AppendProfile(PDPTString, 4)
    End Sub


    ''' <summary>
    ''' Erstellt leeren Profile5 Eintrag
    ''' </summary>
    Public Sub Append5()
        Dim ch As Char = "0"c
        Dim sb As New StringBuilder()

        ' Nineteen zeros: every ppO2, OTU, CNS and setpoint field is 0.
        sb.Append(ch, m_BlockLength5)
        AppendProfile(sb.ToString, 5)
    End Sub

    ''' <summary>
    ''' partial pressure of oxygen [Sauerstoff-Partialdruck] des letzten Tauchgangs bei CCR- oder SCR-Tauchgängen
    ''' </summary>
    ''' <param name="ppO2"></param>
    Public Sub Append5(ByVal ppO2 As Single)
        Dim ch As Char = "0"c
        Dim sb As New StringBuilder()

        If ppO2 < 0 Then : ppO2 = 0 : End If
        ' ppO2 for sensor 1 in hundredths, so 1.3 gives '130'. The other 16 characters are zeros,
        ' so GetPPO2 returns 0 for sensors 2 and 3 on such a block.
        sb.Append((ppO2 * 100).ToString("000"))
        sb.Append(ch, m_BlockLength5 - 3)
        AppendProfile(sb.ToString, 5)
    End Sub

    ''' <summary>
    ''' ppO2 für 3 Sensoren
    ''' </summary>
    ''' <param name="ppO21"></param>
    ''' <param name="ppO22"></param>
    ''' <param name="ppO23"></param>
    Public Sub Append5(ByVal ppO21 As Single, _
                       ByVal ppO22 As Single, _
                       ByVal ppO23 As Single)
        Dim ch As Char = "0"c
        Dim sb As New StringBuilder()

        If ppO21 < 0 Then : ppO21 = 0 : End If
        If ppO22 < 0 Then : ppO22 = 0 : End If
        If ppO23 < 0 Then : ppO23 = 0 : End If

        ' Three sensors in hundredths fill positions 1-9; OTU, CNS and setpoint are zero-filled.
        sb.Append((ppO21 * 100).ToString("000"))
        sb.Append((ppO22 * 100).ToString("000"))
        sb.Append((ppO23 * 100).ToString("000"))
        sb.Append(ch, m_BlockLength5 - 9)
        AppendProfile(sb.ToString, 5)
    End Sub

    ''' <summary>
    ''' ppO2 für 3 Sensoren, OTU und CNS
    ''' </summary>
    ''' <param name="ppO21"></param>
    ''' <param name="ppO22"></param>
    ''' <param name="ppO23"></param>
    ''' <param name="OTU"></param>
    ''' <param name="CNS"></param>
    ''' <param name="Setpoint"></param>
    Public Sub Append5(ByVal ppO21 As Single, _
                       ByVal ppO22 As Single, _
                       ByVal ppO23 As Single, _
                       ByVal OTU As Single, _
                       ByVal CNS As Single, _
                       ByVal Setpoint As Single)
        Dim ch As Char = "0"c
        Dim sb As New StringBuilder()

        If ppO21 < 0 Then : ppO21 = 0 : End If
        If ppO22 < 0 Then : ppO22 = 0 : End If
        If ppO23 < 0 Then : ppO23 = 0 : End If

        If OTU < 0 Then : OTU = 0 : End If
        If CNS < 0 Then : CNS = 0 : End If
        If Setpoint < 0 Then : Setpoint = 0 : End If


        ' Example: 1.2, 1.21, 1.19, OTU 12.5, CNS 8.3 and setpoint 1.3 give '120121119', '0125',
        ' '0083', '13', exactly 19 characters, so no padding follows. Setpoints of 10 or more, and
        ' OTU or CNS of 1000 or more, format wider than their fields.
        sb.Append((ppO21 * 100).ToString("000"))
        sb.Append((ppO22 * 100).ToString("000"))
        sb.Append((ppO23 * 100).ToString("000"))
        sb.Append((OTU * 10).ToString("0000"))
        sb.Append((CNS * 10).ToString("0000"))
        sb.Append((Setpoint * 10).ToString("00"))
        AppendProfile(sb.ToString, 5)
    End Sub

#End Region


    ''' <summary>
    ''' Clamps the index to the cached profile 1 range and returns the end time of that sample, so
    ''' index 9 at a 2-second interval gives 20. With no cached blocks the index ends up at 0, so
    ''' the result is one interval.
    ''' </summary>
    Public Function GetSeconds(ByVal Index As Long) As Long
        ' Sekundenwert ermitteln
        If Index >= m_ProfilePoints1 Then
            Index = m_ProfilePoints1 - 1
        End If
        If Index < 0 Then
            Index = 0
        End If
        Return CLng((Index + 1) * m_Interval)
    End Function

    ''' <summary>
    ''' Recounts profile 2 first, which updates the cached count as a side effect, then clamps the
    ''' index to the last block and decodes positions 9-11. With profile 2 empty the function exits
    ''' early and returns 0.
    ''' </summary>
    Public Function GetRBT(ByVal Index As Long) As Single
        ' RBT ermitteln
        Dim Value As Single
        Dim CurrentBlock As String
        Dim Start As Long

        If m_ProfileString2 = "" Then Exit Function

        m_ProfilePoints2 = CLng(Len(m_ProfileString2) / m_BlockLength2)
        If Index >= m_ProfilePoints2 Then
            Index = m_ProfilePoints2 - 1
        End If
        If Index < 0 Then
            Index = 0
        End If
        Start = CLng(Index * m_BlockLength2 + 1)
        CurrentBlock = Mid(m_ProfileString2, CInt(Start), m_BlockLength2)
        ' Mid returns an empty string when Start lies past the end, in which case Value keeps its
        ' default 0.
        If CurrentBlock.Length > 0 Then
            Value = CSng(Mid(CurrentBlock, 9, 3))
        End If
        Return (Value)
    End Function

    ''' <summary>
    ''' Same recount-clamp-decode pattern on profile 3, reading heart rate from positions 9-11; an
    ''' empty profile 3 gives 0.
    ''' </summary>
    Public Function GetHeartrate(ByVal Index As Long) As Single
        ' Pulsrate ermitteln
        Dim Value As Single
        Dim CurrentBlock As String
        Dim Start As Long

        If m_ProfileString3 = "" Then Exit Function

        m_ProfilePoints3 = CLng(Len(m_ProfileString3) / m_BlockLength3)
        If Index >= m_ProfilePoints3 Then
            Index = m_ProfilePoints3 - 1
        End If
        If Index < 0 Then
            Index = 0
        End If
        Start = CLng(Index * m_BlockLength3 + 1)
        CurrentBlock = Mid(m_ProfileString3, CInt(Start), m_BlockLength3)
        Value = 0
        If CurrentBlock.Length > 0 Then Value = CSng(Mid(CurrentBlock, 9, 3))
        Return (Value)
    End Function

    ''' <summary>
    ''' Returns the single tank digit at position 8 of the clamped profile 2 block, or 0 when
    ''' profile 2 is empty. It also recounts profile 1, so calling it refreshes the range GetSeconds
    ''' uses.
    ''' </summary>
    Public Function GetTankID(ByVal Index As Long) As Integer
        ' TankID ermitteln
        Dim Value As Integer
        Dim CurrentBlock As String
        Dim Start As Long

        If m_ProfileString2 = "" Then Exit Function

        m_ProfilePoints1 = CLng(Len(m_ProfileString1) / m_BlockLength1)
        m_ProfilePoints2 = CLng(Len(m_ProfileString2) / m_BlockLength2)
        If Index >= m_ProfilePoints2 Then
            Index = m_ProfilePoints2 - 1
        End If
        If Index < 0 Then
            Index = 0
        End If
        Start = CLng(Index * m_BlockLength2 + 1)
        CurrentBlock = Mid(m_ProfileString2, CInt(Start), m_BlockLength2)
        Value = 0
        If CurrentBlock.Length > 0 Then Value = CInt(Mid(CurrentBlock, 8, 1))
        Return (Value)
    End Function

    ''' <summary>
    ''' Finds the gas switch nearest to AtIndex: backwards, the last block before AtIndex's run of
    ''' tank digits, and forwards, the first block after it. With tanks 1,1,2,2,2,2,3 and AtIndex 3,
    ''' these are 1 and 6; the distances are 2 and 3, so 1 is returned. Ties go to the forward
    ''' candidate.
    ''' </summary>
    Public Function GetGasSwitchNear(ByVal AtIndex As Long) As Long
        If m_ProfileString2 = "" Then Exit Function

        Dim Tank As String
        Dim TankID As String
        Dim i As Long
        Dim ReturnValue As Long
        Dim Start As Integer
        Dim LastTank As Long

        ' Prev
        TankID = CStr(GetTankID(AtIndex))
        ' GetTankID has recounted profile 2, so the forward side starts at its last block.
        ReturnValue = m_ProfilePoints2 - 1
        ' LastTank stays 0 when no different tank appears at or before AtIndex, and ReturnValue
        ' stays at the last block when none appears after it.
        For i = AtIndex To 0 Step -1
            Start = CInt(i * m_BlockLength2)
            Tank = m_ProfileString2.Substring(Start + 7, 1)
            If TankID <> Tank Then
                LastTank = i
                Exit For
            End If
        Next

        ' Next
        For i = AtIndex + 1 To m_ProfilePoints2 - 1
            Start = CInt(i * m_BlockLength2)
            Tank = m_ProfileString2.Substring(Start + 7, 1)
            If TankID <> Tank Then
                ReturnValue = i
                Exit For
            End If
        Next

        ' Return nearest
        If AtIndex - LastTank < ReturnValue - AtIndex Then
            Return LastTank
        Else
            Return ReturnValue
        End If
    End Function

    ''' <summary>
    ''' Decodes the compass as a whole number from positions 12-14 of the clamped profile 3 block,
    ''' after recounting profile 3; an empty profile 3 gives 0.
    ''' </summary>
    Public Function GetCompass(ByVal Index As Long) As Single
        ' Kompasswert ermitteln
        Dim Value As Single
        Dim CurrentBlock As String
        Dim Start As Long

        If m_ProfileString3 = "" Then Exit Function

        m_ProfilePoints3 = CLng(Len(m_ProfileString3) / m_BlockLength3)
        If Index >= m_ProfilePoints3 Then
            Index = m_ProfilePoints3 - 1
        End If
        If Index < 0 Then
            Index = 0
        End If
        Start = CLng(Index * m_BlockLength3 + 1)
        CurrentBlock = Mid(m_ProfileString3, CInt(Start), m_BlockLength3)
        If CurrentBlock.Length > 0 Then
            Value = CSng(Mid(CurrentBlock, 12, 3))
        End If

        Return (Value)
    End Function

    ''' <summary>
    ''' Profile 4 readers recount, clamp and decode one three-digit field: deco time from positions
    ''' 1-3 here, stop time from 4-6 and stop depth from 7-9 in the next two functions. An empty
    ''' profile 4 gives 0.
    ''' </summary>
    Public Function GetDecoTime(ByVal Index As Long) As Integer
        '  Dekozeit ermitteln
        Dim Value As Integer
        Dim CurrentBlock As String
        Dim Start As Long

        If m_ProfileString4 = "" Then Exit Function

        m_ProfilePoints4 = CLng(Len(m_ProfileString4) / m_BlockLength4)
        If Index >= m_ProfilePoints4 Then
            Index = m_ProfilePoints4 - 1
        End If
        If Index < 0 Then
            Index = 0
        End If
        Start = CLng(Index * m_BlockLength4 + 1)
        CurrentBlock = Mid(m_ProfileString4, CInt(Start), m_BlockLength4)
        If CurrentBlock.Length > 0 Then
            Value = CInt(Mid(CurrentBlock, 1, 3))
        End If
        Return (Value)
    End Function

    Public Function GetStopTime(ByVal Index As Long) As Integer
        ' Stopzeit ermitteln
        Dim Value As Integer
        Dim CurrentBlock As String
        Dim Start As Long

        If m_ProfileString4 = "" Then Exit Function

        m_ProfilePoints4 = CLng(Len(m_ProfileString4) / m_BlockLength4)
        If Index >= m_ProfilePoints4 Then
            Index = m_ProfilePoints4 - 1
        End If
        If Index < 0 Then
            Index = 0
        End If
        Start = CLng(Index * m_BlockLength4 + 1)
        CurrentBlock = Mid(m_ProfileString4, CInt(Start), m_BlockLength4)
        If CurrentBlock.Length > 0 Then
            Value = CInt(Mid(CurrentBlock, 4, 3))
        End If
        Return (Value)
    End Function

    Public Function GetStopDepth(ByVal Index As Long) As Integer
        ' Stop-Tiefe ermitteln
        Dim Value As Integer
        Dim CurrentBlock As String
        Dim Start As Long

        If m_ProfileString4 = "" Then Exit Function

        m_ProfilePoints4 = CLng(Len(m_ProfileString4) / m_BlockLength4)
        If Index >= m_ProfilePoints4 Then
            Index = m_ProfilePoints4 - 1
        End If
        If Index < 0 Then
            Index = 0
        End If
        Start = CLng(Index * m_BlockLength4 + 1)
        CurrentBlock = Mid(m_ProfileString4, CInt(Start), m_BlockLength4)
        If CurrentBlock.Length > 0 Then
            Value = CInt(Mid(CurrentBlock, 7, 3))
        End If
        Return (Value)
    End Function

    ''' <summary>
    ''' Sensor 1, 2 or 3 selects positions 1-3, 4-6 or 7-9, each divided by 100, so '130' gives 1.3.
    ''' Any other sensor number returns 0.
    ''' </summary>
    Public Function GetPPO2(ByVal Index As Long, ByVal Sensor As Integer) As Single
        ' ppO2 ermittel
        Dim Value As Single
        Dim CurrentBlock As String
        Dim Start As Long

        If m_ProfileString5 = "" Then Exit Function

        m_ProfilePoints5 = CLng(Len(m_ProfileString5) / m_BlockLength5)
        If Index >= m_ProfilePoints5 Then
            Index = m_ProfilePoints5 - 1
        End If
        If Index < 0 Then
            Index = 0
        End If
        Start = CLng(Index * m_BlockLength5 + 1)
        CurrentBlock = Mid(m_ProfileString5, CInt(Start), m_BlockLength5)
        Select Case Sensor
            Case 1
                ' ppo2_1 
                If CurrentBlock.Length > 0 Then Value = CSng(Math.Round(CDbl(Mid(CurrentBlock, 1, 3)) / 100, 2))
            Case 2
                ' ppo2_2 
                If CurrentBlock.Length > 0 Then Value = CSng(Math.Round(CDbl(Mid(CurrentBlock, 4, 3)) / 100, 2))
            Case 3
                ' ppo2_3
                If CurrentBlock.Length > 0 Then Value = CSng(Math.Round(CDbl(Mid(CurrentBlock, 7, 3)) / 100, 2))
        End Select
        Return (Value)
    End Function

    ''' <summary>
    ''' OTU from positions 10-13 in tenths, rounded to one place, so '0125' gives 12.5.
    ''' </summary>
    Public Function GetOTU(ByVal Index As Long) As Single
        ' OTU ermitteln
        Dim Value As Single
        Dim CurrentBlock As String
        Dim Start As Long

        If m_ProfileString5 = "" Then Exit Function

        m_ProfilePoints5 = CLng(Len(m_ProfileString5) / m_BlockLength5)
        If Index >= m_ProfilePoints5 Then
            Index = m_ProfilePoints5 - 1
        End If
        If Index < 0 Then
            Index = 0
        End If
        Start = CLng(Index * m_BlockLength5 + 1)
        CurrentBlock = Mid(m_ProfileString5, CInt(Start), m_BlockLength5)
        If CurrentBlock.Length > 0 Then Value = CSng(Math.Round(CDbl(Mid(CurrentBlock, 10, 4)) / 10, 1))
        Return (Value)
    End Function

    ''' <summary>
    ''' CNS from positions 14-17 in tenths, so '0083' gives 8.3.
    ''' </summary>
    Public Function GetCNS(ByVal Index As Long) As Single
        ' CNS ermitteln
        Dim Value As Single
        Dim CurrentBlock As String
        Dim Start As Long

        If m_ProfileString5 = "" Then Exit Function

        m_ProfilePoints5 = CLng(Len(m_ProfileString5) / m_BlockLength5)
        If Index >= m_ProfilePoints5 Then
            Index = m_ProfilePoints5 - 1
        End If
        If Index < 0 Then
            Index = 0
        End If
        Start = CLng(Index * m_BlockLength5 + 1)
        CurrentBlock = Mid(m_ProfileString5, CInt(Start), m_BlockLength5)
        If CurrentBlock.Length > 0 Then Value = CSng(Math.Round(CDbl(Mid(CurrentBlock, 14, 4)) / 10, 1))
        Return (Value)
    End Function

    ''' <summary>
    ''' Setpoint from the two characters at positions 18-19 in tenths, so '13' gives 1.3.
    ''' </summary>
    Public Function GetSetpoint(ByVal Index As Long) As Single
        Dim Value As Single
        Dim CurrentBlock As String
        Dim Start As Long

        If m_ProfileString5 = "" Then Exit Function

        m_ProfilePoints5 = CLng(Len(m_ProfileString5) / m_BlockLength5)
        If Index >= m_ProfilePoints5 Then
            Index = m_ProfilePoints5 - 1
        End If
        If Index < 0 Then
            Index = 0
        End If
        Start = CLng(Index * m_BlockLength5 + 1)
        CurrentBlock = Mid(m_ProfileString5, CInt(Start), m_BlockLength5)
        If CurrentBlock.Length > 0 Then Value = CSng(Math.Round(CDbl(Mid(CurrentBlock, 18, 2)) / 10, 1))
        Return (Value)
    End Function

#Region " Profil bearbeiten "
    ''' <summary>
    ''' Setzt alle Werte auf einen bestimmten Tank
    ''' </summary>
    ''' <param name="TankID">Neuer Wert für alle Messpunkte</param>
    Public Sub SetTankID(ByVal TankID As Integer)
        ' Overwrites the tank digit at position 8 of every profile 2 block. An empty profile 2 is
        ' first filled with zero blocks matching profile 1's cached count. The loop bound is the
        ' cached profile 2 count, so every block is reached only if that count is current.
        If m_ProfileString2 = "" Then ' create empty profile
            CreateEmptyProfile(2)
        End If

        Dim i As Long
        Dim Start As Integer

        For i = 0 To m_ProfilePoints2 - 1
            Start = CType(i * m_BlockLength2, Integer)
            ' The Mid statement writes at most one character, so only the first digit of a
            ' multi-digit ID lands in the block.
            Mid(m_ProfileString2, CInt(Start + 8), 1) = TankID.ToString
        Next
    End Sub
    ''' <summary>
    ''' Ändert die TankID des Profiles um den Gasswichtpunkt herum
    ''' -> am gasswichtpunkt also zwischen den beiden unterschiedlichen werten
    ''' </summary>
    ''' <param name="AtIndex">Index of Gasswitchpoint</param>
    ''' <param name="FromTankID">TankID Vorher</param>
    ''' <param name="ToTankID">TankID nachher</param>
    ''' <remarks></remarks>
    Public Sub SetTankID(ByVal AtIndex As Long, ByVal FromTankID As Integer, ByVal ToTankID As Integer)
        ' Moves or creates a switch between AtIndex and AtIndex + 1. Example: tanks 1,1,1,1 with
        ' AtIndex 1, FromTankID 1 and ToTankID 2 give 1,1,2,2. The backward walk rewrites
        ' AtIndex's run to FromTankID, and the forward walk rewrites the run starting at AtIndex +
        ' 1 to ToTankID.
        If m_ProfileString2 = "" Then ' create empty profile
            CreateEmptyProfile(2)
        End If

        ' Prev
        Dim TankNr As String
        Dim i As Long
        Dim Start As Integer
        ' Read before the loop changes anything; blocks are rewritten only while they still carry
        ' this tank, so the walk stops at the previous switch.
        Dim TankID As String = CStr(GetTankID(AtIndex))
        For i = AtIndex To 0 Step -1
            Start = CInt(i * m_BlockLength2)
            TankNr = m_ProfileString2.Substring(Start + 7, 1)
            If TankID <> TankNr Then
                Exit For
            End If
            Mid(m_ProfileString2, Start + 8, 1) = FromTankID.ToString
        Next

        ' Next
        TankID = CStr(GetTankID(AtIndex + 1))
        ' Compares against the tank of the block after AtIndex, read before those blocks change,
        ' so the walk stops at the next switch. AtIndex ends as the last block of FromTankID and
        ' AtIndex + 1 as the first of ToTankID.
        For i = AtIndex + 1 To m_ProfilePoints2 - 1
            Start = CInt(i * m_BlockLength2)
            TankNr = m_ProfileString2.Substring(Start + 7, 1)
            If TankID <> TankNr Then
                Exit For
            End If
            Mid(m_ProfileString2, Start + 8, 1) = ToTankID.ToString
        Next

    End Sub

#End Region


    Public Function GetProfileString(ByVal ProfileID As Integer) As String
        Return ProfileString(ProfileID)
    End Function

    ''' <summary>
    ''' FromIndex is clamped to between 0 and the cached block count, so asking past the end gives
    ''' an empty string. With 11-wide blocks, FromIndex 3 starts at character offset 33.
    ''' </summary>
    Public Function GetProfileString(ByVal ProfileID As Integer, ByVal FromIndex As Integer) As String
        If FromIndex > ProfilePoints(ProfileID) Then FromIndex = CInt(ProfilePoints(ProfileID))
        If FromIndex < 0 Then FromIndex = 0
        Return ProfileString(ProfileID).Substring(BlockLength(ProfileID) * FromIndex)
    End Function

    ''' <summary>
    ''' Returns blocks FromIndex up to but not including ToIndex, with both clamped to between 0 and
    ''' the cached count. With 12-wide blocks, 2 and 5 give the 36 characters starting at offset 24.
    ''' </summary>
    Public Function GetProfileString(ByVal ProfileID As Integer, ByVal FromIndex As Integer, ByVal ToIndex As Integer) As String
        If FromIndex > ProfilePoints(ProfileID) Then FromIndex = CInt(ProfilePoints(ProfileID))
        If FromIndex < 0 Then FromIndex = 0
        If ToIndex > ProfilePoints(ProfileID) Then ToIndex = CInt(ProfilePoints(ProfileID))
        If ToIndex < 0 Then ToIndex = 0
        Return ProfileString(ProfileID).Substring(BlockLength(ProfileID) * FromIndex, (ToIndex - FromIndex) * BlockLength(ProfileID))
    End Function

    ''' <summary>
    ''' Appends one zero block per cached profile 1 block to profiles 2 to 5; other IDs do nothing.
    ''' Existing blocks are kept, so a profile that already had data ends up longer than profile 1.
    ''' The block counts are recounted afterwards.
    ''' </summary>
    Public Sub CreateEmptyProfile(ByVal ProfileID As Integer)
        Dim i As Integer
        Select Case ProfileID
            Case 2
                ' Each Append2 call also adds tank 0 to TankIDs if it is not listed yet; the other
                ' profiles' empty appends leave the list alone.
                For i = 1 To CInt(m_ProfilePoints1)
                    Append2()
                Next
            Case 3
                For i = 1 To CInt(m_ProfilePoints1)
                    Append3()
                Next
            Case 4
                For i = 1 To CInt(m_ProfilePoints1)
                    Append4()
                Next
            Case 5
                For i = 1 To CInt(m_ProfilePoints1)
                    Append5()
                Next
        End Select
        CalcProfilePoints()
    End Sub

    ''' <summary>
    ''' Writes seven colon-separated parts, the fixed prefix, the interval and the five strings, in
    ''' the layout PasteFromClipboard and ClipboardContains split apart. The Append methods write
    ''' digits only, so the split recovers the parts, and empty profiles still keep their slot.
    ''' </summary>
    Public Sub CopyToClipboard()
        Dim ClipboardText As String = "AlrevoProfile:" & m_Interval & ":" & _
            m_ProfileString1 & ":" & _
            m_ProfileString2 & ":" & _
            m_ProfileString3 & ":" & _
            m_ProfileString4 & ":" & _
            m_ProfileString5

        ' Windows Forms clipboard calls need a single-threaded apartment thread.
        Windows.Forms.Clipboard.SetText(ClipboardText)
    End Sub

    ''' <summary>
    ''' Appends all five profiles by default.
    ''' </summary>
    Public Sub PasteFromClipboard()
        PasteFromClipboard(ProfileBuilder.ePastePosition.Append, True, True, True, True, True)
    End Sub

    Public Sub PasteFromClipboard(ByVal Position As ProfileBuilder.ePastePosition)
        PasteFromClipboard(Position, True, True, True, True, True)
    End Sub

    ''' <summary>
    ''' Does nothing unless the text carries the prefix and splits into exactly seven parts. The
    ''' pasted interval replaces the current one even when no profile is selected, without the
    ''' property's minimum of 1. Each selected profile is then prefixed, appended or replaced, and
    ''' CalcValues recounts and recomputes everything.
    ''' </summary>
    Public Sub PasteFromClipboard(ByVal Position As ProfileBuilder.ePastePosition, ByVal Profile1 As Boolean, ByVal Profile2 As Boolean, ByVal Profile3 As Boolean, ByVal Profile4 As Boolean, ByVal Profile5 As Boolean)
        Dim ClipboardContent As String
        Dim ProfileParts() As String

        ClipboardContent = Windows.Forms.Clipboard.GetText
        If ClipboardContent.StartsWith("AlrevoProfile:") Then
            ProfileParts = ClipboardContent.Split(":"c)
            If ProfileParts.Length = 7 Then
                m_Interval = CInt(ProfileParts(1))
                Select Case Position
                    Case ProfileBuilder.ePastePosition.Append
                        If Profile1 Then m_ProfileString1 &= ProfileParts(2)
                        If Profile2 Then m_ProfileString2 &= ProfileParts(3)
                        If Profile3 Then m_ProfileString3 &= ProfileParts(4)
                        If Profile4 Then m_ProfileString4 &= ProfileParts(5)
                        If Profile5 Then m_ProfileString5 &= ProfileParts(6)

                    Case ProfileBuilder.ePastePosition.InsertBefore
                        If Profile1 Then m_ProfileString1 = ProfileParts(2) & m_ProfileString1
                        If Profile2 Then m_ProfileString2 = ProfileParts(3) & m_ProfileString2
                        If Profile3 Then m_ProfileString3 = ProfileParts(4) & m_ProfileString3
                        If Profile4 Then m_ProfileString4 = ProfileParts(5) & m_ProfileString4
                        If Profile5 Then m_ProfileString5 = ProfileParts(6) & m_ProfileString5

                    Case ProfileBuilder.ePastePosition.Overwrite
                        If Profile1 Then m_ProfileString1 = ProfileParts(2)
                        If Profile2 Then m_ProfileString2 = ProfileParts(3)
                        If Profile3 Then m_ProfileString3 = ProfileParts(4)
                        If Profile4 Then m_ProfileString4 = ProfileParts(5)
                        If Profile5 Then m_ProfileString5 = ProfileParts(6)
                End Select

                ' Werte aktualisieren
                CalcValues()
            End If
        End If
    End Sub

    ''' <summary>
    ''' True only when the clipboard holds prefixed text whose part for that profile exists and is
    ''' non-empty. It checks a minimum part count, whereas the paste needs exactly seven parts; any
    ''' other ID or text gives False.
    ''' </summary>
    Public Function ClipboardContains(ByVal ProfileID As Integer) As Boolean
        Dim ClipboardContent As String
        Dim ProfileParts() As String
        ClipboardContent = Windows.Forms.Clipboard.GetText
        If ClipboardContent.StartsWith("AlrevoProfile:") Then
            ProfileParts = ClipboardContent.Split(":"c)
            Select Case ProfileID
                Case 1
                    If ProfileParts.Length >= 3 AndAlso
                       ProfileParts(2) <> "" Then
                        Return True
                    End If
                Case 2
                    If ProfileParts.Length >= 4 AndAlso
                       ProfileParts(3) <> "" Then
                        Return True
                    End If
                Case 3
                    If ProfileParts.Length >= 5 AndAlso
                       ProfileParts(4) <> "" Then
                        Return True
                    End If
                Case 4
                    If ProfileParts.Length >= 6 AndAlso
                       ProfileParts(5) <> "" Then
                        Return True
                    End If
                Case 5
                    If ProfileParts.Length >= 7 AndAlso
                       ProfileParts(6) <> "" Then
                        Return True
                    End If
            End Select
        End If
    End Function

#Region " Shared Methoden "
    ''' <summary>
    ''' Berechnet anhand der Gesamttauchzeit das interval
    ''' </summary>
    ''' <param name="Divetime"></param>
    ''' <returns>Intervall in Sekunden</returns>
    ''' <remarks></remarks>
    Public Function CalculateInterval(ByVal Divetime As Integer) As Integer
        ' Uses this instance's profile 1 text with the shared calculation below.
        Return CalculateInterval(m_ProfileString1, Divetime)
    End Function

#End Region


    ''' <summary>
    ''' Spreads the dive time over profile 1's blocks: points = length / 12, then interval = minutes
    ''' × 60 / points, rounded up. 50 blocks (600 characters) over 25 minutes give 1500 / 50 = 30 s,
    ''' and 40 blocks over 21 minutes give 31.5, returned as 32. The 12 equals profile 1's block
    ''' width, which a shared method cannot read from an instance. Empty text gives 0.
    ''' </summary>
    Public Shared Function CalculateInterval(ByVal Profilestring1 As String, ByVal Divetime As Integer) As Integer
        Dim ProfilePoints1 As Double

        If Profilestring1.Length = 0 Then Return 0

        ProfilePoints1 = (Profilestring1.Length / 12)
        ProfilePoints1 = (Divetime * 60) / ProfilePoints1
        Return CInt(Math.Ceiling(ProfilePoints1))
    End Function

#End Region

#Region " Typen "
    ''' <summary>
    ''' Five Boolean warning flags for profile 1; the string constructor reads them from 0-based
    ''' positions 1 to 5 of its argument.
    ''' </summary>
    Public Class WarningFlags
        Public Deco As Boolean
        Public RBT As Boolean
        Public Ascent As Boolean
        Public Descent As Boolean
        Public Work As Boolean

        Public Sub New()
            Deco = False
            RBT = False
            Ascent = False
            Descent = False
            Work = False
        End Sub

        Public Sub New(ByVal pDeco As Boolean, _
                       ByVal pRBT As Boolean, _
                       ByVal pAscent As Boolean, _
                       ByVal pDescent As Boolean, _
                       ByVal pWork As Boolean)
            Deco = pDeco
            RBT = pRBT
            Ascent = pAscent
            Descent = pDescent
            Work = pWork
        End Sub

        ''' <summary>
        ''' Index 0 of the text is skipped, so it needs at least six characters. Each character goes
        ''' through CBool, which turns '0' into False, a non-zero digit into True, and throws on
        ''' non-numeric text.
        ''' </summary>
        Public Sub New(ByVal WarningFlags As String)
            Deco = CBool(WarningFlags.Substring(1, 1))
            RBT = CBool(WarningFlags.Substring(2, 1))
            Ascent = CBool(WarningFlags.Substring(3, 1))
            Descent = CBool(WarningFlags.Substring(4, 1))
            Work = CBool(WarningFlags.Substring(5, 1))
        End Sub
    End Class

#End Region

#Region " Enumerationen "
    Public Enum TimeUnit
        Seconds
        Minutes
    End Enum
    ''' <summary>
    ''' Chooses how PasteFromClipboard combines pasted text with each selected profile: in front of
    ''' it, after it, or replacing it.
    ''' </summary>
    Public Enum ePastePosition
        InsertBefore
        Append
        Overwrite
    End Enum
    Public Enum eWarningType
        Deco = 6
        RBT = 7
        Ascent = 8
        DecoIgnored = 9
        Work = 10
    End Enum
#End Region

End Class
End Namespace
