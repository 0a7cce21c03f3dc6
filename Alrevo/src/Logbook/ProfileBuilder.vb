' Stores a sampled dive log as five parallel strings of fixed-width digit fields, called tracks,
' with one block of characters per sample, and reads, writes, inserts, deletes and summarises
' those samples by index. Track 1 holds depth and five warning flags. Track 2 holds temperature,
' pressure, a one-digit tank number and RBT, and track 3 holds two more pressures, heart rate and
' compass. Track 4 holds deco time, stop time and stop depth, and track 5 holds three ppO2
' readings, OTU, CNS and setpoint. Samples are Interval seconds apart and share an index across
' tracks, so the multi-track insert and delete overloads apply one index and count to every
' non-empty track. Values are stored as scaled integers in metres, Celsius and bar; accessors
' convert through Units when the Common unit switches ask otherwise, and CalcValues must run after
' the strings change to refresh cached counts, dive time and statistics.
Imports System.Text
Imports System.Windows
Imports Alrevo.Calculations


Namespace Logbook
''' <summary>
''' Every track string is a run of equal-length blocks, and the n-th block of each track describes
''' the sample taken at index n. All index arithmetic in this class is block index times that
''' track's block length.
''' </summary>
Public Class ProfileBuilder
    Implements ICloneable

#Region "Enums"

    ''' <summary>
    ''' Each value is the 1-based character position of that flag inside a track-1 block, after the
    ''' five depth digits at positions 1 to 5. IsWarning reads Mid(Block, value, 1) and SetWarning
    ''' writes at block start plus value, so changing a number moves which character is read and
    ''' written.
    ''' </summary>
    Public Enum eWarningType
        Deco = 6
        RBT = 7
        Ascent = 8
        DecoIgnored = 9
        Work = 10
    End Enum

    Public Enum TimeUnit
        Seconds
        Minutes
    End Enum

    ''' <summary>
    ''' Chooses how PasteFromClipboard combines each selected clipboard track with the current one:
    ''' the pasted text goes in front, goes after, or replaces it.
    ''' </summary>
    Public Enum ePastePosition
        InsertBefore
        Append
        Overwrite
    End Enum

#End Region

#Region "Subclasses"

    ''' <summary>
    ''' Five flags in the order Deco, RBT, Ascent, Descent, Work. ToString and the String
    ''' constructor convert between this object and a five-character text in that order, the form
    ''' Append1 accepts for positions 6 to 10 of a track-1 block.
    ''' </summary>
    Public Class WarningFlags
        Public Deco As Boolean = False
        Public RBT As Boolean = False
        Public Ascent As Boolean = False
        Public Descent As Boolean = False
        Public Work As Boolean = False

        Public Sub New()
        End Sub

        Public Sub New(ByVal pDeco As Boolean, ByVal pRBT As Boolean, ByVal pAscent As Boolean, ByVal pDescent As Boolean, ByVal pWork As Boolean)
            Deco = pDeco
            RBT = pRBT
            Ascent = pAscent
            Descent = pDescent
            Work = pWork
        End Sub

        ''' <summary>
        ''' Reads the first five characters, one per flag, in the same order ToString writes them.
        ''' Each one-character string goes through Visual Basic's implicit String-to-Boolean
        ''' conversion, so "1" gives True and "0" gives False. A string shorter than five characters
        ''' makes Substring throw.
        ''' </summary>
        Public Sub New(ByVal WarningFlags As String)
            Deco = WarningFlags.Substring(0, 1)
            RBT = WarningFlags.Substring(1, 1)
            Ascent = WarningFlags.Substring(2, 1)
            Descent = WarningFlags.Substring(3, 1)
            Work = WarningFlags.Substring(4, 1)
        End Sub

        ''' <summary>
        ''' Appends one Converter.Binary.Bool2Bin result per flag. Append1(Single, WarningFlags)
        ''' pads the block from whatever length this returns, so the block stays 12 characters only
        ''' while this text is five characters long.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim sb As New StringBuilder
            sb.Append(Converter.Binary.Bool2Bin(Deco))
            sb.Append(Converter.Binary.Bool2Bin(RBT))
            sb.Append(Converter.Binary.Bool2Bin(Ascent))
            sb.Append(Converter.Binary.Bool2Bin(Descent))
            sb.Append(Converter.Binary.Bool2Bin(Work))
            Return sb.ToString
        End Function
    End Class

#End Region

#Region "Properties"

    ''' <summary>
    ''' Default indexed property over the five raw track strings, keyed 1 to 5. An unknown ID reads
    ''' as an empty string, but a write with an unknown ID replaces track 1. Setting a string does
    ''' not refresh counts or statistics, so call CalcValues afterwards.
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
        Set(ByVal value As String)
            Select Case ProfileID
                Case 1
                    m_ProfileString1 = value
                Case 2
                    m_ProfileString2 = value
                Case 3
                    m_ProfileString3 = value
                Case 4
                    m_ProfileString4 = value
                Case 5
                    m_ProfileString5 = value
                Case Else
                    m_ProfileString1 = value
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Seconds between consecutive samples; every track uses the same spacing. The setter raises
    ''' anything below 1 to 1. However, the constructors and PasteFromClipboard assign m_Interval
    ''' directly, and the parameterless constructor leaves it at 0. As a result the field can be 0,
    ''' and the TimeSpan getters check for that case.
    ''' </summary>
    Public Property Interval() As Integer
        Get
            Return m_Interval
        End Get
        Set(ByVal value As Integer)
            If Value >= 1 Then
                m_Interval = Value
            Else
                m_Interval = 1
            End If
        End Set
    End Property

    ''' <summary>
    ''' Raw track strings. Each one is a run of blocks of the matching m_BlockLength characters, in
    ''' the digit layouts the Append methods write.
    ''' </summary>
    Private m_ProfileString1 As String
    Private m_ProfileString2 As String
    Private m_ProfileString3 As String
    Private m_ProfileString4 As String
    Private m_ProfileString5 As String

    ''' <summary>
    ''' Per-track numeric arrays, sized block width by sample count. CalcValues resizes all five and
    ''' fills row 0 of m_ProfileArr1 with depths.
    ''' </summary>
    Private m_ProfileArr1(,) As Single = New Single(0, 0) {}
    Private m_ProfileArr2(,) As Single = New Single(0, 0) {}
    Private m_ProfileArr3(,) As Single = New Single(0, 0) {}
    Private m_ProfileArr4(,) As Single = New Single(0, 0) {}
    Private m_ProfileArr5(,) As Single = New Single(0, 0) {}

    Private m_Interval As Integer
    Private m_DecoDive As Boolean

    ' Property DecoDive
    Public Property DecoDive() As Boolean
        Get
            Return m_DecoDive
        End Get
        Set(ByVal value As Boolean)
            m_DecoDive = value
        End Set
    End Property

    ' Property ProfileAvailable
    Public ReadOnly Property ProfileAvailable() As Boolean
        Get
            Return (m_ProfileString1.Length > 0)
        End Get
    End Property
    ''' <summary>
    ''' Tests string length only. A track made entirely of zero blocks still counts as available;
    ''' IsEmptyProfile tells those cases apart.
    ''' </summary>
    Public ReadOnly Property ProfileAvailable(ByVal ProfileID As Integer) As Boolean
        Get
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


    ''' <summary>
    ''' Characters per sample block, fixed by the parameterless constructor. Track 1 is depth 5 +
    ''' flags 5 + fill 2, track 2 is 3 + 4 + 1 + 3, track 3 is 4 + 4 + 3 + 3, track 4 is 3 + 3 + 3,
    ''' and track 5 is 3 + 3 + 3 + 4 + 4 + 2. Every offset used in the getters and setters is
    ''' relative to these layouts.
    ''' </summary>
    Private m_BlockLength1 As Integer
    Private m_BlockLength2 As Integer
    Private m_BlockLength3 As Integer
    Private m_BlockLength4 As Integer
    Private m_BlockLength5 As Integer

    ''' <summary>
    ''' Cached sample counts, each the string length divided by the block length. CalcValues,
    ''' CalcProfilePoints and IsEmptyProfile refresh them, and so does each per-track getter or
    ''' setter before it clamps its index. Because of this they can be stale right after a string is
    ''' assigned directly.
    ''' </summary>
    Private m_ProfilePoints1 As Long
    Private m_ProfilePoints2 As Long
    Private m_ProfilePoints3 As Long
    Private m_ProfilePoints4 As Long
    Private m_ProfilePoints5 As Long

    ''' <summary>
    ''' Returns the cached count without recounting. Call CalcProfilePoints or CalcValues first if a
    ''' track string has changed since the last recount.
    ''' </summary>
    Public ReadOnly Property ProfilePoints(ByVal ProfileID As Integer) As Long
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
    ''' Exposes the per-track block width so callers can slice ProfileString output into samples;
    ''' unknown IDs give 0.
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
    ''' Summary statistics, written only by CalcValues. They hold stored units (metres, Celsius,
    ''' bar), and the properties below convert them on read.
    ''' </summary>
    Private m_MaxDepth As Single
    Private m_AvgDepth As Single
    Private m_DiveTime As Single
    Private m_DiveTimeSAC As Single
    Private m_MinTemp As Single
    Private m_MaxTemp As Single
    Private m_AvgTemp As Single
    Private m_MinPress1 As Single
    Private m_MaxPress1 As Single
    Private m_MinPress2 As Single
    Private m_MaxPress2 As Single
    Private m_MinPress3 As Single
    Private m_MaxPress3 As Single
    Private m_MinRBT As Single
    Private m_MaxRBT As Single
    Private m_MinHeartRate As Single
    Private m_MaxHeartRate As Single
    Private m_MinDecoTime As Single
    Private m_MaxDecoTime As Single
    Private m_MinStopTime As Single
    Private m_MaxStopTime As Single
    Private m_MinOTU As Single
    Private m_MaxOTU As Single
    Private m_MinCNS As Single
    Private m_MaxCNS As Single

    ''' <summary>
    ''' Converts to feet whenever Common.UnitFeet is set. The overload taking Metric returns the
    ''' stored metre value when Metric is True, whatever the unit switch says.
    ''' </summary>
    Public ReadOnly Property MaxDepth() As Single
        Get
            If Common.UnitFeet Then
                Return Units.ToFeet(m_MaxDepth)
            End If
            Return m_MaxDepth
        End Get

    End Property
    Public ReadOnly Property MaxDepth(ByVal Metric As Boolean) As Single
        Get
            If Common.UnitFeet AndAlso Not Metric Then
                Return Units.ToFeet(m_MaxDepth)
            End If
            Return m_MaxDepth
        End Get

    End Property
    Public ReadOnly Property AvgDepth() As Single
        Get
            If Common.UnitFeet Then
                Return Units.ToFeet(m_AvgDepth)
            End If
            Return m_AvgDepth
        End Get
    End Property
    Public ReadOnly Property AvgDepth(ByVal Metric As Boolean) As Single
        Get
            If Common.UnitFeet AndAlso Not Metric Then
                Return Units.ToFeet(m_AvgDepth)
            End If
            Return m_AvgDepth
        End Get
    End Property
    ''' <summary>
    ''' Dive time in minutes: the first non-empty track's sample count times Interval, as set by
    ''' CalcValues.
    ''' </summary>
    Public ReadOnly Property DiveTime() As Single
        Get
            Return m_DiveTime
        End Get
    End Property
    ''' <summary>
    ''' Minutes counted only over samples whose depth is at least SAC.DepthThreshold, the same
    ''' samples that feed AvgDepth.
    ''' </summary>
    Public ReadOnly Property DiveTimeSAC() As Single
        Get
            Return m_DiveTimeSAC
        End Get
    End Property

    ''' <summary>
    ''' Temperatures are stored in Celsius as decoded from track 2, and are returned in Fahrenheit
    ''' when Common.UnitFahrenh is set.
    ''' </summary>
    Public ReadOnly Property MinTemp() As Single
        Get
            If Common.UnitFahrenh Then
                Return Units.ToFahrenheit(m_MinTemp)
            End If
            Return m_MinTemp
        End Get
    End Property
    Public ReadOnly Property MinTemp(ByVal Metric As Boolean) As Single
        Get
            If Common.UnitFahrenh AndAlso Not Metric Then
                Return Units.ToFahrenheit(m_MinTemp)
            End If
            Return m_MinTemp
        End Get
    End Property


    Public ReadOnly Property MaxTemp() As Single
        Get
            If Common.UnitFahrenh Then
                Return Units.ToFahrenheit(m_MaxTemp)
            End If
            Return m_MaxTemp
        End Get
    End Property
    Public ReadOnly Property MaxTemp(ByVal Metric As Boolean) As Single
        Get
            If Common.UnitFahrenh AndAlso Not Metric Then
                Return Units.ToFahrenheit(m_MaxTemp)
            End If
            Return m_MaxTemp
        End Get
    End Property

    Public ReadOnly Property AvgTemp() As Single
        Get
            If Common.UnitFahrenh Then
                Return Units.ToFahrenheit(m_AvgTemp)
            End If
            Return m_AvgTemp
        End Get
    End Property
    Public ReadOnly Property AvgTemp(ByVal Metric As Boolean) As Single
        Get
            If Common.UnitFahrenh AndAlso Not Metric Then
                Return Units.ToFahrenheit(m_AvgTemp)
            End If
            Return m_AvgTemp
        End Get
    End Property

    ''' <summary>
    ''' First-tank pressure from track 2, converted to psi when Common.UnitPsi is set.
    ''' </summary>
    Public ReadOnly Property MinPress1() As Single
        Get
            If Common.UnitPsi Then
                Return Units.ToPSI(m_MinPress1)
            End If
            Return m_MinPress1
        End Get
    End Property
    Public ReadOnly Property MinPress1(ByVal Metric As Boolean) As Single
        Get
            If Common.UnitPsi AndAlso Not Metric Then
                Return Units.ToPSI(m_MinPress1)
            End If
            Return m_MinPress1
        End Get
    End Property
        
    Public ReadOnly Property MaxPress1() As Single
        Get
            If Common.UnitPsi Then
                Return Units.ToPSI(m_MaxPress1)
            End If
            Return m_MaxPress1
        End Get
    End Property
    Public ReadOnly Property MaxPress1(ByVal Metric As Boolean) As Single
        Get
            If Common.UnitPsi AndAlso Not Metric Then
                Return Units.ToPSI(m_MaxPress1)
            End If
            Return m_MaxPress1
        End Get
    End Property   
    ''' <summary>
    ''' Pressures 2 and 3 come from track 3, with the same psi rule as pressure 1.
    ''' </summary>
    Public ReadOnly Property MinPress2() As Single
        Get
            If Common.UnitPsi Then
                Return Units.ToPSI(m_MinPress2)
            End If
            Return m_MinPress2
        End Get
    End Property
    Public ReadOnly Property MinPress2(ByVal Metric As Boolean) As Single
        Get
            If Common.UnitPsi AndAlso Not Metric Then
                Return Units.ToPSI(m_MinPress2)
            End If
            Return m_MinPress2
        End Get
    End Property

    Public ReadOnly Property MaxPress2() As Single
        Get
            If Common.UnitPsi Then
                Return Units.ToPSI(m_MaxPress2)
            End If
            Return m_MaxPress2
        End Get
    End Property
    Public ReadOnly Property MaxPress2(ByVal Metric As Boolean) As Single
        Get
            If Common.UnitPsi AndAlso Not Metric Then
                Return Units.ToPSI(m_MaxPress2)
            End If
            Return m_MaxPress2
        End Get
    End Property

    ''' <summary>
    ''' Pressure 3 has no Metric overload, so it always follows Common.UnitPsi.
    ''' </summary>
    Public ReadOnly Property MinPress3() As Single
        Get
            If Common.UnitPsi Then
                Return Units.ToPSI(m_MinPress3)
            End If
            Return m_MinPress3
        End Get
    End Property

    Public ReadOnly Property MaxPress3() As Single
        Get
            If Common.UnitPsi Then
                Return Units.ToPSI(m_MaxPress3)
            End If
            Return m_MaxPress3
        End Get
    End Property

    ''' <summary>
    ''' The RBT, heart rate, deco, stop, OTU and CNS extremes are returned exactly as CalcValues
    ''' decoded them, without unit conversion.
    ''' </summary>
    Public ReadOnly Property MinRBT() As Single
        Get
            Return m_MinRBT
        End Get
    End Property
    
    Public ReadOnly Property MaxRBT() As Single
        Get
            Return m_MaxRBT
        End Get
    End Property

    Public ReadOnly Property MinHeartRate() As Single
        Get
            Return m_MinHeartRate
        End Get
    End Property

    Public ReadOnly Property MaxHeartRate() As Single
        Get
            Return m_MaxHeartRate
        End Get
    End Property

    Public ReadOnly Property MinDecoTime() As Single
        Get
            Return m_MinDecoTime
        End Get
    End Property

    Public ReadOnly Property MaxDecoTime() As Single
        Get
            Return m_MaxDecoTime
        End Get
    End Property

    Public ReadOnly Property MinStopTime() As Single
        Get
            Return m_MinStopTime
        End Get
    End Property

    Public ReadOnly Property MaxStopTime() As Single
        Get
            Return m_MaxStopTime
        End Get
    End Property

    Public ReadOnly Property MinOTU() As Single
        Get
            Return m_MinOTU
        End Get
    End Property

    Public ReadOnly Property MaxOTU() As Single
        Get
            Return m_MaxOTU
        End Get
    End Property

    Public ReadOnly Property MinCNS() As Single
        Get
            Return m_MinCNS
        End Get
    End Property

    Public ReadOnly Property MaxCNS() As Single
        Get
            Return m_MaxCNS
        End Get
    End Property

    ''' <summary>
    ''' m_TankIDs gathers, in first-seen order, the distinct tank numbers passed to the Append2
    ''' overloads, with 0 for the overloads that write a zero tank digit. Clear empties both lists.
    ''' </summary>
    Private m_TankIDs As List(Of Integer) = New List(Of Integer)
    Private m_TankList As List(Of Tank) = New List(Of Tank)

    ''' <summary>
    ''' Returns the live list, so changes made by a caller change this builder's state too.
    ''' </summary>
    Public ReadOnly Property TankIDs() As List(Of Integer)
        Get
            Return m_TankIDs
        End Get
    End Property
    Public ReadOnly Property TankList() As List(Of Tank)
        Get
            Return m_TankList
        End Get
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Sets the fixed block widths and starts each track empty, with a one-column array per track.
    ''' Interval stays 0 here; the other constructors set it.
    ''' </summary>
    Public Sub New()
        m_BlockLength1 = 12
        m_ProfileString1 = ""
        m_ProfileArr1 = New Single(m_BlockLength1 - 1, 0) {}

        m_BlockLength2 = 11
        m_ProfileString2 = ""
        m_ProfileArr2 = New Single(m_BlockLength2 - 1, 0) {}

        m_BlockLength3 = 14
        m_ProfileString3 = ""
        m_ProfileArr3 = New Single(m_BlockLength3 - 1, 0) {}

        m_BlockLength4 = 9
        m_ProfileString4 = ""
        m_ProfileArr4 = New Single(m_BlockLength4 - 1, 0) {}

        m_BlockLength5 = 19
        m_ProfileString5 = ""
        m_ProfileArr5 = New Single(m_BlockLength5 - 1, 0) {}
    End Sub

    ''' <summary>
    ''' Chains to the parameterless constructor for block widths and empty tracks, then stores the
    ''' interval directly, bypassing the lower bound in the Interval property. Counts and statistics
    ''' stay unset until CalcValues runs.
    ''' </summary>
    Public Sub New(ByVal ProfileInt As Integer, ByVal Profile1 As String)
        Me.New()
        m_Interval = ProfileInt
        m_ProfileString1 = Profile1
    End Sub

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
        Me.m_Interval = ProfileInt
        m_ProfileString1 = Profile1
        m_ProfileString2 = Profile2
        m_ProfileString3 = Profile3
        m_ProfileString4 = Profile4
        m_ProfileString5 = Profile5
    End Sub

#End Region

#Region "Clone"

    ''' <summary>
    ''' MemberwiseClone copies field values. Strings are immutable, so later edits to one builder's
    ''' tracks do not show in the other. The two tank lists and the numeric arrays, however, are the
    ''' same objects in both builders.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.MemberwiseClone()
    End Function

#End Region

#Region "Calculate"

    ''' <summary>
    ''' Recomputes every cached count and statistic from the five strings. PasteFromClipboard calls
    ''' it, and other callers must call it after changing strings before reading the statistic
    ''' properties. Each track is scanned block by block with a 1-based Mid start that advances by
    ''' the block width.
    ''' </summary>
    Public Sub CalcValues()

        ' Each string is expected to hold whole blocks; for example, 36 characters in track 1 give
        ' 3 samples.
        m_ProfilePoints1 = Len(m_ProfileString1) / m_BlockLength1
        m_ProfilePoints2 = Len(m_ProfileString2) / m_BlockLength2
        m_ProfilePoints3 = Len(m_ProfileString3) / m_BlockLength3
        m_ProfilePoints4 = Len(m_ProfileString4) / m_BlockLength4
        m_ProfilePoints5 = Len(m_ProfileString5) / m_BlockLength5

        ' Dive time in minutes comes from the first non-empty track, and is 0 when every track is
        ' empty. For example, 720 samples at a 5-second interval give 60 minutes.
        If m_ProfilePoints1 > 0 Then
            m_DiveTime = (m_ProfilePoints1 * m_Interval) / 60
        ElseIf m_ProfilePoints2 > 0 Then
            m_DiveTime = (m_ProfilePoints2 * m_Interval) / 60
        ElseIf m_ProfilePoints3 > 0 Then
            m_DiveTime = (m_ProfilePoints3 * m_Interval) / 60
        ElseIf m_ProfilePoints4 > 0 Then
            m_DiveTime = (m_ProfilePoints4 * m_Interval) / 60
        ElseIf m_ProfilePoints5 > 0 Then
            m_DiveTime = (m_ProfilePoints5 * m_Interval) / 60
        Else
            m_DiveTime = 0
        End If


        ' Arrays are rebuilt with one column per sample. For an empty track the upper bound is -1,
        ' which .NET accepts as a zero-width dimension.
        m_ProfileArr1 = New Single(m_BlockLength1 - 1, m_ProfilePoints1 - 1) {}
        m_ProfileArr2 = New Single(m_BlockLength2 - 1, m_ProfilePoints2 - 1) {}
        m_ProfileArr3 = New Single(m_BlockLength3 - 1, m_ProfilePoints3 - 1) {}
        m_ProfileArr4 = New Single(m_BlockLength4 - 1, m_ProfilePoints4 - 1) {}
        m_ProfileArr5 = New Single(m_BlockLength5 - 1, m_ProfilePoints5 - 1) {}

        Dim i As Long
        Dim Value As Single
        Dim Block As String
        ' 1-based start of the current block for Mid. After sample i it moves to i times the block
        ' length plus 1, for example 13 after the first 12-character block.
        Dim IStart As Long = 1

        Dim SACCounter As Integer
        m_MaxDepth = 0
        m_AvgDepth = 0
        SACCounter = 0
        ' Depth track: every sample counts toward the maximum, but only samples at or below
        ' SAC.DepthThreshold depth are summed and counted for AvgDepth and DiveTimeSAC.
        For i = 1 To m_ProfilePoints1
            Block = Mid(m_ProfileString1, IStart, m_BlockLength1)

            ' The first five digits are centimetres, so "02345" becomes 23.45 m.
            Value = CSng(Math.Round(CDbl(Mid(Block, 1, 5)) / 100, 2))
            If Value > m_MaxDepth Then
                m_MaxDepth = Value
            End If
            If Value >= SAC.DepthThreshold Then
                m_AvgDepth += Value
                SACCounter += 1
            End If

            ' Column i - 1 of row 0 holds the depth of sample i - 1.
            m_ProfileArr1(0, i - 1) = Value
            IStart = (i * m_BlockLength1) + 1
        Next
        ' The guard keeps AvgDepth at 0 when no sample reached the threshold, and DiveTimeSAC is
        ' then 0 as well. For example, 300 qualifying samples at a 4 s interval give 20 minutes.
        If SACCounter > 0 Then m_AvgDepth /= SACCounter
        m_DiveTimeSAC = (SACCounter * m_Interval) / 60

        IStart = 1
        ' Minimum accumulators start from high sentinels (100, 9999, 999) so the first sample
        ' replaces them. An empty track leaves every statistic at 0 instead of a sentinel.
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
            Block = Mid(m_ProfileString2, IStart, m_BlockLength2)

            ' Temperature in tenths of a degree: "215" becomes 21.5.
            Value = CSng(Math.Round(CDbl(Mid(Block, 1, 3)) / 10, 2))
            If Value > m_MaxTemp Then
                m_MaxTemp = Value
            End If
            If Value < m_MinTemp Then
                m_MinTemp = Value
            End If
            m_AvgTemp += Value
            m_ProfileArr2(0, i - 1) = Value

            ' Pressure at characters 4 to 7, in tenths: "2000" becomes 200.0.
            Value = CSng(Math.Round(CDbl(Mid(Block, 4, 4)) / 10, 2))
            If Value > m_MaxPress1 Then
                m_MaxPress1 = Value
            End If
            If Value < m_MinPress1 Then
                m_MinPress1 = Value
            End If

            ' RBT at characters 9 to 11 is a whole number; character 8, the tank digit, is
            ' skipped.
            Value = CSng(Mid(Block, 9, 3))
            If Value > m_MaxRBT Then
                m_MaxRBT = Value
            End If
            If Value < m_MinRBT Then
                m_MinRBT = Value
            End If

            IStart = (i * m_BlockLength2) + 1
        Next
        ' The average temperature divides by every sample in track 2, whereas AvgDepth divides
        ' only by the qualifying samples.
        If m_ProfilePoints2 > 0 Then m_AvgTemp /= m_ProfilePoints2

        IStart = 1
        ' Track 3 layout: pressure 2 at characters 1 to 4, pressure 3 at 5 to 8, heart rate at 9
        ' to 11 and compass at 12 to 14. Compass is not summarised.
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
            Block = Mid(m_ProfileString3, IStart, m_BlockLength3)

            Value = CSng(Math.Round(CDbl(Mid(Block, 1, 4)) / 10, 2))
            If Value > m_MaxPress2 Then
                m_MaxPress2 = Value
            End If
            If Value < m_MinPress2 Then
                m_MinPress2 = Value
            End If
            Value = CSng(Math.Round(CDbl(Mid(Block, 5, 4)) / 10, 2))
            If Value > m_MaxPress3 Then
                m_MaxPress3 = Value
            End If
            If Value < m_MinPress3 Then
                m_MinPress3 = Value
            End If

            Value = CSng(Mid(Block, 9, 3))
            If Value > m_MaxHeartRate Then
                m_MaxHeartRate = Value
            End If
            If Value < m_MinHeartRate Then
                m_MinHeartRate = Value
            End If

            IStart = (i * m_BlockLength3) + 1
        Next

        IStart = 1
        ' Track 4: deco time at characters 1 to 3 and stop time at 4 to 6 are whole numbers. Stop
        ' depth at 7 to 9 is not summarised.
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
            Block = Mid(m_ProfileString4, IStart, m_BlockLength4)

            Value = CSng(Mid(Block, 1, 3))
            If Value > m_MaxDecoTime Then
                m_MaxDecoTime = Value
            End If
            If Value < m_MinDecoTime Then
                m_MinDecoTime = Value
            End If
            Value = CSng(Mid(Block, 4, 3))
            If Value > m_MaxStopTime Then
                m_MaxStopTime = Value
            End If
            If Value < m_MinStopTime Then
                m_MinStopTime = Value
            End If

            IStart = (i * m_BlockLength4) + 1
        Next

        IStart = 1
        ' Track 5: OTU at characters 10 to 13 and CNS at 14 to 17 are tenths rounded to one
        ' decimal, so "0125" becomes 12.5. The three ppO2 fields and the setpoint are not
        ' summarised.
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
            Block = Mid(m_ProfileString5, IStart, m_BlockLength5)

            Value = CSng(Math.Round(CDbl(Mid(Block, 10, 4)) / 10, 1))
            If Value > m_MaxOTU Then
                m_MaxOTU = Value
            End If
            If Value < m_MinOTU Then
                m_MinOTU = Value
            End If
            Value = CSng(Math.Round(CDbl(Mid(Block, 14, 4)) / 10, 1))
            If Value > m_MaxCNS Then
                m_MaxCNS = Value
            End If
            If Value < m_MinCNS Then
                m_MinCNS = Value
            End If

            IStart = (i * m_BlockLength5) + 1
        Next
    End Sub

    ''' <summary>
    ''' Refreshes only the five cached counts. CreateEmptyProfile calls it after appending blocks,
    ''' and it is lighter than CalcValues when statistics are not needed.
    ''' </summary>
    Public Sub CalcProfilePoints()
        m_ProfilePoints1 = Len(m_ProfileString1) / m_BlockLength1
        m_ProfilePoints2 = Len(m_ProfileString2) / m_BlockLength2
        m_ProfilePoints3 = Len(m_ProfileString3) / m_BlockLength3
        m_ProfilePoints4 = Len(m_ProfileString4) / m_BlockLength4
        m_ProfilePoints5 = Len(m_ProfileString5) / m_BlockLength5
    End Sub

#End Region

#Region "Clear"

    ''' <summary>
    ''' Empties every track and both tank lists, and sets the interval back to 1. Cached counts and
    ''' statistics keep their old values until CalcValues or a recounting accessor runs.
    ''' </summary>
    Public Sub Clear()
        m_ProfileString1 = ""
        m_ProfileArr1 = New Single(m_BlockLength1 - 1, 0) {}

        m_ProfileString2 = ""
        m_ProfileArr2 = New Single(m_BlockLength2 - 1, 0) {}

        m_ProfileString3 = ""
        m_ProfileArr3 = New Single(m_BlockLength3 - 1, 0) {}

        m_ProfileString4 = ""
        m_ProfileArr4 = New Single(m_BlockLength4 - 1, 0) {}

        m_ProfileString5 = ""
        m_ProfileArr5 = New Single(m_BlockLength5 - 1, 0) {}

        m_Interval = 1

        m_TankIDs.Clear()
        m_TankList.Clear()
    End Sub

#End Region

#Region "Ensure Zero Depth End"

    ''' <summary>
    ''' Appends one all-zero block to track 1 when the last sample has a non-zero depth, so the
    ''' profile ends at depth 0. Only track 1 grows; the other tracks keep their length.
    ''' </summary>
    Public Sub EnsureZeroDepthEnd()
        Dim Points As Integer

        ' Points is the sample count, which GetDepth clamps to the last index. Metric True keeps
        ' the test in metres. An empty track reads as 0, so nothing is appended.
        Points = m_ProfileString1.Length / m_BlockLength1
        If GetDepth(Points, True) <> 0 Then
            Append1()
        End If
    End Sub

#End Region

#Region "Fixes"

    ''' <summary>
    ''' Fills zero readings in track 2 with later non-zero readings. Also copies the leading
    ''' three-digit field of the first non-zero track-4 block into every block before it.
    ''' </summary>
    Public Sub FixZeroValuesAtStart()
        Dim i As Long
        Dim j As Long
        Dim LastTemp As String = ""
        Dim Temp As String = ""
        Dim LastPress As String = ""
        Dim Press As String = ""
        Dim LastTank As String = ""
        Dim Tank As String = ""


        'Set Temp and Press as the same value as appearing first in the profile.
        If m_ProfileString2.Length > 0 Then
            ' Walks track 2 from the last block to the first. A temperature of "000" is replaced
            ' by LastTemp, the nearest later non-zero value, and LastTemp is not updated on a
            ' replacement, so a whole run of zeros gets the same value. For example, temperatures
            ' 000,000,215,000,210 become 215,215,215,210,210, while zeros after the last non-zero
            ' reading stay. Pressure is handled the same way.
            For i = (m_ProfileString2.Length - m_BlockLength2) To 0 Step -m_BlockLength2
                Temp = m_ProfileString2.Substring(i, 3)
                If LastTemp <> "" AndAlso LastTemp <> "000" AndAlso Temp = "000" Then
                    ' Substring offsets are 0-based but the Mid statement is 1-based. That is why
                    ' the temperature field at characters 1 to 3 is written at i + 1 and the
                    ' pressure field at 4 to 7 at i + 4.
                    Mid(m_ProfileString2, i + 1, 3) = LastTemp
                Else
                    LastTemp = Temp
                End If
                Press = m_ProfileString2.Substring(i + 3, 4)
                If LastPress <> "" AndAlso LastPress <> "0000" AndAlso Press = "0000" Then
                    Mid(m_ProfileString2, i + 4, 4) = LastPress
                Else
                    LastPress = Press
                End If
            Next
        End If

        'Tank.
        If m_ProfileString4.Length > 0 Then
            ' Finds the first block from the start whose first three characters are not "000",
            ' copies those characters into that block and every earlier one, then stops. Later
            ' blocks are left as they are.
            For i = 0 To m_ProfileString4.Length - m_BlockLength4 Step m_BlockLength4
                Tank = m_ProfileString4.Substring(i, 3)
                If Tank <> "000" Then
                    For j = i To 0 Step -m_BlockLength4
                        Mid(m_ProfileString4, j + 1, 3) = Tank
                    Next
                    Exit For
                End If
            Next
        End If
    End Sub

#End Region

#Region "Append"

    ''' <summary>
    ''' True for a missing track or one made only of '0' characters, such as blocks written by the
    ''' parameterless Append methods or CreateEmptyProfile. It also refreshes the cached count of
    ''' the track it checks, and unknown IDs count as empty.
    ''' </summary>
    Public Function IsEmptyProfile(ByVal ProfileID As Integer) As Boolean
        Dim c As Char = "0"
        Dim sb As New StringBuilder
        Select Case ProfileID
            Case 1
                If m_ProfileString1.Length = 0 Then Return True
                m_ProfilePoints1 = Len(m_ProfileString1) / m_BlockLength1
                ' The zero string is as long as the whole blocks counted, so a string with any
                ' extra characters beyond whole blocks never compares equal.
                sb.Append(c, m_BlockLength1 * m_ProfilePoints1)
                Return (m_ProfileString1 = sb.ToString)
            Case 2
                If m_ProfileString2.Length = 0 Then Return True
                m_ProfilePoints2 = Len(m_ProfileString2) / m_BlockLength2
                sb.Append(c, m_BlockLength2 * m_ProfilePoints2)
                Return (m_ProfileString2 = sb.ToString)
            Case 3
                If m_ProfileString3.Length = 0 Then Return True
                m_ProfilePoints3 = Len(m_ProfileString3) / m_BlockLength3
                sb.Append(c, m_BlockLength3 * m_ProfilePoints3)
                Return (m_ProfileString3 = sb.ToString)
            Case 4
                If m_ProfileString4.Length = 0 Then Return True
                m_ProfilePoints4 = Len(m_ProfileString4) / m_BlockLength4
                sb.Append(c, m_BlockLength4 * m_ProfilePoints4)
                Return (m_ProfileString4 = sb.ToString)
            Case 5
                If m_ProfileString5.Length = 0 Then Return True
                m_ProfilePoints5 = Len(m_ProfileString5) / m_BlockLength5
                sb.Append(c, m_BlockLength5 * m_ProfilePoints5)
                Return (m_ProfileString5 = sb.ToString)
            Case Else
                Return True
        End Select
    End Function

    ''' <summary>
    ''' The single place where the Append overloads extend a track; an ID outside 1 to 5 goes to
    ''' track 1. No length check is made, so each caller must pass exactly one block of that track's
    ''' width.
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

#Region "Profile1"

    ''' <summary>
    ''' Adds a zero block: depth 0 with all flags off.
    ''' </summary>
    Public Sub Append1()
        Dim c As Char = "0"
        Dim sb As New StringBuilder

        sb.Append(c, m_BlockLength1)

        AppendProfile(sb.ToString, 1)
    End Sub
    ''' <summary>
    ''' Depth in metres is written in centimetres as five digits, so 12.34 becomes "01234", and the
    ''' rest of the block is zero-filled. A negative depth is stored as 0. A depth of 1000 m or more
    ''' would give six digits, lengthen the block and shift every later sample.
    ''' </summary>
    Public Sub Append1(ByVal Depth As Single)
        Dim c As Char = "0"
        Dim sb As New StringBuilder

        If Depth < 0 Then Depth = 0
        ' Depth
        sb.Append((Depth * 100).ToString("00000"))

        sb.Append(c, m_BlockLength1 - 5)

        AppendProfile(sb.ToString, 1)
    End Sub
    ''' <summary>
    ''' Writes the depth, then the flags Deko, RBT, Aufstieg, Abstieg and Arbeit at positions 6 to
    ''' 10, then m_BlockLength1 - 10 zeros. The block is 12 characters only if each Bool2Bin call
    ''' returns one character.
    ''' </summary>
    Public Sub Append1(ByVal Depth As Single, ByVal Deko As Boolean, ByVal RBT As Boolean, ByVal Aufstieg As Boolean, ByVal Abstieg As Boolean, ByVal Arbeit As Boolean)
        Dim c As Char = "0"
        Dim sb As New StringBuilder

        If Depth < 0 Then Depth = 0

        ' Depth
        sb.Append((Depth * 100).ToString("00000"))

        ' Deco
        sb.Append(Converter.Binary.Bool2Bin(Deko))

        ' RBT
        sb.Append(Converter.Binary.Bool2Bin(RBT))

        ' Aufstieg
        sb.Append(Converter.Binary.Bool2Bin(Aufstieg))

        ' Abstieg
        sb.Append(Converter.Binary.Bool2Bin(Abstieg))

        ' Arbeit
        sb.Append(Converter.Binary.Bool2Bin(Arbeit))

        ' Fill
        sb.Append(c, m_BlockLength1 - 10)

        AppendProfile(sb.ToString, 1)
    End Sub

    ''' <summary>
    ''' Copies the first five characters of WarningFlags as the flag field, so the string needs at
    ''' least five characters. The fill is computed from the current length, which gives a
    ''' 12-character block when those flags are single characters.
    ''' </summary>
    Public Sub Append1(ByVal Depth As Single, ByVal WarningFlags As String)
        Dim c As Char = "0"
        Dim sb As New StringBuilder

        If Depth < 0 Then Depth = 0

        ' Depth
        sb.Append((Depth * 100).ToString("00000"))

        ' Warnings
        sb.Append(WarningFlags.Substring(0, 5))

        ' Fill
        sb.Append(c, m_BlockLength1 - sb.Length)

        AppendProfile(sb.ToString, 1)
    End Sub

    ''' <summary>
    ''' Same layout as the String overload, with the flags rendered by WarningFlags.ToString.
    ''' </summary>
    Public Sub Append1(ByVal Depth As Single, ByVal WarningFlags As ProfileBuilder.WarningFlags)
        Dim c As Char = "0"
        Dim sb As New StringBuilder

        If Depth < 0 Then Depth = 0

        ' Depth
        sb.Append((Depth * 100).ToString("00000"))

        ' Warnings
        sb.Append(WarningFlags.ToString)

        ' Fill
        sb.Append(c, m_BlockLength1 - sb.Length)

        AppendProfile(sb.ToString, 1)
    End Sub

#End Region

#Region "Profile2"

    ''' <summary>
    ''' Adds a zero block to track 2, and records tank 0 in m_TankIDs if it is not there yet,
    ''' because the block's tank digit is 0.
    ''' </summary>
    Public Sub Append2()
        Dim c As Char = "0"
        Dim sb As New StringBuilder

        sb.Append(c, m_BlockLength2)

        AppendProfile(sb.ToString, 2)

        If Not m_TankIDs.Contains(0) Then
            m_TankIDs.Add(0)
        End If
    End Sub
    ''' <summary>
    ''' Temperature in tenths as three digits, so 21.5 becomes "215". Pressure, tank and RBT stay 0,
    ''' and tank 0 is recorded.
    ''' </summary>
    Public Sub Append2(ByVal Temp As Single)
        Dim c As Char = "0"
        Dim sb As New StringBuilder

        If Temp < 0 Then Temp = 0
        ' Temp
        sb.Append((Temp * 10).ToString("000"))

        sb.Append(c, m_BlockLength2 - 3)

        AppendProfile(sb.ToString, 2)

        If Not m_TankIDs.Contains(0) Then
            m_TankIDs.Add(0)
        End If
    End Sub
    ''' <summary>
    ''' Builds the 11-character block from fixed-width fields. Right keeps the last digits, so an
    ''' oversized value is cut rather than widened. For example, a temperature of 21.46 rounds to
    ''' 21.5 and gives "215", while 123.4 would give "234"; a pressure of 200.04 gives "2000".
    ''' </summary>
    Public Sub Append2(ByVal Temp As Single, ByVal Pres As Single, ByVal Tank As Integer, ByVal RBT As Integer)

        If Temp < 0 Then Temp = 0
        If Pres < 0 Then Pres = 0
        If RBT < 0 Then RBT = 0

        ' Temp
        Dim Block As String = Right("000" & CStr(CInt(Math.Round(Temp, 1) * 10)), 3)

        ' Pres
        Block &= Right("0000" & CStr(CInt(Math.Round(Pres, 1) * 10)), 4)

        ' Tank
        Block &= Right("0" & Tank, 1)

        ' RBT
        Block &= Right("000" & RBT, 3)

        ' Only the last digit of Tank fits in the block, while m_TankIDs below receives the whole
        ' Tank value.
        AppendProfile(Block, 2)

        If Not m_TankIDs.Contains(Tank) Then
            m_TankIDs.Add(Tank)
        End If
    End Sub

#End Region

#Region "Profile3"

    ''' <summary>
    ''' Adds a zero block to track 3.
    ''' </summary>
    Public Sub Append3()
        Dim c As Char = "0"
        Dim sb As New StringBuilder

        sb.Append(c, m_BlockLength3)

        AppendProfile(sb.ToString, 3)
    End Sub
    ''' <summary>
    ''' Pressures are rounded to one decimal and stored in tenths as four digits; heart rate and
    ''' compass are stored as three-digit whole numbers. Right cuts any longer value to its last
    ''' digits.
    ''' </summary>
    Public Sub Append3(ByVal Pres2 As Single, ByVal Pres3 As Single, ByVal HeartR As Integer, ByVal Comp As Integer)

        ' Pres2
        Dim Block As String = Right("0000" & CStr(CInt(Math.Round(Pres2, 1) * 10)), 4)

        ' Pres3
        Block &= Right("0000" & CStr(CInt(Math.Round(Pres3, 1) * 10)), 4)

        ' Heartrate
        Block &= Right("000" & HeartR, 3)

        ' Compass
        Block &= Right("000" & Comp, 3)

        AppendProfile(Block, 3)
    End Sub

#End Region

#Region "Profile4"

    ''' <summary>
    ''' Adds a zero block to track 4.
    ''' </summary>
    Public Sub Append4()
        Dim c As Char = "0"
        Dim sb As New StringBuilder

        sb.Append(c, m_BlockLength4)

        AppendProfile(sb.ToString, 4)
    End Sub
    ''' <summary>
    ''' Stores DecoTime, with negatives as 0, in the first three characters and zero-fills the rest,
    ''' so stop time and stop depth read 0.
    ''' </summary>
    Public Sub Append4(ByVal DecoTime As Integer)
        Dim c As Char = "0"
        Dim sb As New StringBuilder

        If DecoTime < 0 Then DecoTime = 0
        sb.Append(Right("000" & DecoTime, 3))

        sb.Append(c, m_BlockLength4 - 3)

        AppendProfile(sb.ToString, 4)
    End Sub
    ''' <summary>
    ''' Each field is clamped to 0 to 999 so it fits three digits; for example, a DecoTime of 1200
    ''' is stored as "999".
    ''' </summary>
    Public Sub Append4(ByVal DecoTime As Integer, ByVal StopTime As Integer, ByVal StopDepth As Integer)

        If DecoTime < 0 Then DecoTime = 0
        If StopTime < 0 Then StopTime = 0
        If StopDepth < 0 Then StopDepth = 0

        If DecoTime > 999 Then DecoTime = 999
        If StopTime > 999 Then StopTime = 999
        If StopDepth > 999 Then StopDepth = 999

        ' DecoTime
        Dim Block As String = Right("000" & DecoTime, 3)

        ' StopTime
        Block &= Right("000" & StopTime, 3)

        ' StopDepth
        Block &= Right("000" & StopDepth, 3)

        AppendProfile(Block, 4)
    End Sub

#End Region

#Region "Profile5"

    ''' <summary>
    ''' Adds a zero block to track 5.
    ''' </summary>
    Public Sub Append5()
        Dim c As Char = "0"
        Dim sb As New StringBuilder

        sb.Append(c, m_BlockLength5)

        AppendProfile(sb.ToString, 5)
    End Sub

    ''' <summary>
    ''' ppO2 in hundredths as three digits, so 1.3 becomes "130". The remaining 16 characters are
    ''' zeros.
    ''' </summary>
    Public Sub Append5(ByVal ppO2 As Single)
        Dim c As Char = "0"
        Dim sb As New StringBuilder

        If ppO2 < 0 Then ppO2 = 0

        ' ppO2
        sb.Append((ppO2 * 100).ToString("000"))

        sb.Append(c, m_BlockLength5 - 3)

        AppendProfile(sb.ToString, 5)
    End Sub
    ''' <summary>
    ''' The three sensor readings go in hundredths at characters 1 to 9, followed by ten zeros for
    ''' OTU, CNS and setpoint.
    ''' </summary>
    Public Sub Append5(ByVal ppO21 As Single, ByVal ppO22 As Single, ByVal ppO23 As Single)
        Dim c As Char = "0"
        Dim sb As New StringBuilder

        If ppO21 < 0 Then ppO21 = 0
        If ppO22 < 0 Then ppO22 = 0
        If ppO23 < 0 Then ppO23 = 0

        ' ppO21
        sb.Append((ppO21 * 100).ToString("000"))

        ' ppO22
        sb.Append((ppO22 * 100).ToString("000"))

        ' ppO23
        sb.Append((ppO23 * 100).ToString("000"))

        ' Fill
        sb.Append(c, m_BlockLength5 - 9)

        AppendProfile(sb.ToString, 5)
    End Sub
    ''' <summary>
    ''' Fills all 19 characters without any padding: three ppO2 fields in hundredths (3 digits
    ''' each), OTU and CNS in tenths (4 digits each) and the setpoint in tenths (2 digits). For
    ''' example, a setpoint of 1.3 gives "13"; a setpoint of 10 or more would widen the block.
    ''' </summary>
    Public Sub Append5(ByVal ppO21 As Single, ByVal ppO22 As Single, ByVal ppO23 As Single, _
                       ByVal OTU As Single, ByVal CNS As Single, ByVal Setpoint As Single)
        Dim c As Char = "0"
        Dim sb As New StringBuilder

        If ppO21 < 0 Then ppO21 = 0
        If ppO22 < 0 Then ppO22 = 0
        If ppO23 < 0 Then ppO23 = 0

        If OTU < 0 Then OTU = 0
        If CNS < 0 Then CNS = 0
        If Setpoint < 0 Then Setpoint = 0

        ' ppO21
        sb.Append((ppO21 * 100).ToString("000"))

        ' ppO22
        sb.Append((ppO22 * 100).ToString("000"))

        ' ppO23
        sb.Append((ppO23 * 100).ToString("000"))

        ' OTU
        sb.Append((OTU * 10).ToString("0000"))

        ' CNS
        sb.Append((CNS * 10).ToString("0000"))

        ' Setpoint
        sb.Append((Setpoint * 10).ToString("00"))

        AppendProfile(sb.ToString, 5)
    End Sub

#End Region

#End Region

#Region "Insert"

    ''' <summary>
    ''' Converts the time span to a sample count at the current interval, so 60 s at a 5 s interval
    ''' gives 12 blocks. That many zero blocks then go in at the same index in every non-empty
    ''' track, keeping the tracks aligned by index. m_Interval must not be 0.
    ''' </summary>
    Public Sub InsertProfile(ByVal Index As Integer, ByVal Length As TimeSpan)
        Dim Count As Integer = Length.TotalSeconds / m_Interval

        If m_ProfileString1.Length > 0 Then
            InsertProfile(Index, Count, 1)
        End If
        If m_ProfileString2.Length > 0 Then
            InsertProfile(Index, Count, 2)
        End If
        If m_ProfileString3.Length > 0 Then
            InsertProfile(Index, Count, 3)
        End If
        If m_ProfileString4.Length > 0 Then
            InsertProfile(Index, Count, 4)
        End If
        If m_ProfileString5.Length > 0 Then
            InsertProfile(Index, Count, 5)
        End If
    End Sub
    ''' <summary>
    ''' Same as the TimeSpan overload, but with the count given in samples. Empty tracks are
    ''' skipped, so an insert never creates a track.
    ''' </summary>
    Public Sub InsertProfile(ByVal Index As Integer, ByVal Count As Integer)
        If m_ProfileString1.Length > 0 Then
            InsertProfile(Index, Count, 1)
        End If
        If m_ProfileString2.Length > 0 Then
            InsertProfile(Index, Count, 2)
        End If
        If m_ProfileString3.Length > 0 Then
            InsertProfile(Index, Count, 3)
        End If
        If m_ProfileString4.Length > 0 Then
            InsertProfile(Index, Count, 4)
        End If
        If m_ProfileString5.Length > 0 Then
            InsertProfile(Index, Count, 5)
        End If
    End Sub
    ''' <summary>
    ''' Inserts Count zero blocks before sample Index, and negative arguments become 0. An Index
    ''' equal to the sample count appends at the end, and a larger Index moves to the last sample.
    ''' For example, on track 4 (9 characters) Index 2 and Count 3 insert 27 zeros at character
    ''' offset 18. Unknown IDs do nothing.
    ''' </summary>
    Public Sub InsertProfile(ByVal Index As Integer, ByVal Count As Integer, ByVal ProfileID As Integer)
        Dim c As Char = "0"
        Dim lIndex As Integer
        Dim sb As New StringBuilder

        If Index < 0 Then Index = 0
        If Count < 0 Then Count = 0

        Select Case ProfileID
            Case 1
                m_ProfilePoints1 = Len(m_ProfileString1) / m_BlockLength1

                If Index > m_ProfilePoints1 Then
                    Index = m_ProfilePoints1 - 1
                End If
                lIndex = Index * m_BlockLength1

                sb.Append(c, m_BlockLength1 * Count)
                m_ProfileString1 = m_ProfileString1.Insert(lIndex, sb.ToString)

            Case 2
                m_ProfilePoints2 = Len(m_ProfileString2) / m_BlockLength2

                If Index > m_ProfilePoints2 Then
                    Index = m_ProfilePoints2 - 1
                End If
                lIndex = Index * m_BlockLength2

                sb.Append(c, m_BlockLength2 * Count)
                m_ProfileString2 = m_ProfileString2.Insert(lIndex, sb.ToString)
            Case 3
                m_ProfilePoints3 = Len(m_ProfileString3) / m_BlockLength3

                If Index > m_ProfilePoints3 Then
                    Index = m_ProfilePoints3 - 1
                End If
                lIndex = Index * m_BlockLength3

                sb.Append(c, m_BlockLength3 * Count)
                m_ProfileString3 = m_ProfileString3.Insert(lIndex, sb.ToString)
            Case 4
                m_ProfilePoints4 = Len(m_ProfileString4) / m_BlockLength4

                If Index > m_ProfilePoints4 Then
                    Index = m_ProfilePoints4 - 1
                End If
                lIndex = Index * m_BlockLength4

                sb.Append(c, m_BlockLength4 * Count)
                m_ProfileString4 = m_ProfileString4.Insert(lIndex, sb.ToString)
            Case 5
                m_ProfilePoints5 = Len(m_ProfileString5) / m_BlockLength5

                If Index > m_ProfilePoints5 Then
                    Index = m_ProfilePoints5 - 1
                End If
                lIndex = Index * m_BlockLength5

                sb.Append(c, m_BlockLength5 * Count)
                m_ProfileString5 = m_ProfileString5.Insert(lIndex, sb.ToString)
        End Select
    End Sub

#End Region

#Region "Delete"

    ''' <summary>
    ''' Removes the same range from every non-empty track. A track too short for the range is left
    ''' unchanged while the others shrink.
    ''' </summary>
    Public Sub DeleteProfile(ByVal Index As Integer, ByVal Count As Integer)
        If m_ProfileString1.Length > 0 Then
            DeleteProfile(Index, Count, 1)
        End If
        If m_ProfileString2.Length > 0 Then
            DeleteProfile(Index, Count, 2)
        End If
        If m_ProfileString3.Length > 0 Then
            DeleteProfile(Index, Count, 3)
        End If
        If m_ProfileString4.Length > 0 Then
            DeleteProfile(Index, Count, 4)
        End If
        If m_ProfileString5.Length > 0 Then
            DeleteProfile(Index, Count, 5)
        End If
    End Sub
    ''' <summary>
    ''' Removes Count whole blocks starting at sample Index, but only if the range lies inside the
    ''' track, and negative arguments become 0. With 10 samples, Index 8 and Count 2 remove the last
    ''' two samples, while Count 3 removes nothing.
    ''' </summary>
    Public Sub DeleteProfile(ByVal Index As Integer, ByVal Count As Integer, ByVal ProfileID As Integer)

        If Index < 0 Then Index = 0
        If Count < 0 Then Count = 0

        Select Case ProfileID
            Case 1
                m_ProfilePoints1 = Len(m_ProfileString1) / m_BlockLength1

                If Index > m_ProfilePoints1 - Count Then
                    Exit Sub
                End If
                Dim lIndex As Integer = Index * m_BlockLength1
                m_ProfileString1 = m_ProfileString1.Remove(lIndex, m_BlockLength1 * Count)
            Case 2
                m_ProfilePoints2 = Len(m_ProfileString2) / m_BlockLength2

                If Index > m_ProfilePoints2 - Count Then
                    Exit Sub
                End If
                Dim lIndex As Integer = Index * m_BlockLength2
                m_ProfileString2 = m_ProfileString2.Remove(lIndex, m_BlockLength2 * Count)
            Case 3
                m_ProfilePoints3 = Len(m_ProfileString3) / m_BlockLength3

                If Index > m_ProfilePoints3 - Count Then
                    Exit Sub
                End If
                Dim lIndex As Integer = Index * m_BlockLength3
                m_ProfileString3 = m_ProfileString3.Remove(lIndex, m_BlockLength3 * Count)
            Case 4
                m_ProfilePoints4 = Len(m_ProfileString4) / m_BlockLength4

                If Index > m_ProfilePoints4 - Count Then
                    Exit Sub
                End If
                Dim lIndex As Integer = Index * m_BlockLength4
                m_ProfileString4 = m_ProfileString4.Remove(lIndex, m_BlockLength4 * Count)
            Case 5
                m_ProfilePoints5 = Len(m_ProfileString5) / m_BlockLength5

                If Index > m_ProfilePoints5 - Count Then
                    Exit Sub
                End If
                Dim lIndex As Integer = Index * m_BlockLength5
                m_ProfileString5 = m_ProfileString5.Remove(lIndex, m_BlockLength5 * Count)
        End Select

    End Sub

#End Region

#Region "Get"

#Region "GetSeconds"

    ''' <summary>
    ''' Time in seconds at the end of sample Index, counting the first sample as one full interval.
    ''' At a 5 s interval, index 0 gives 5 and index 11 gives 60. It uses the cached track-1 count
    ''' without recounting and clamps Index into range.
    ''' </summary>
    Public Function GetSeconds(ByVal Index As Long) As Long
        If Index >= m_ProfilePoints1 Then
            Index = m_ProfilePoints1 - 1
        End If
        If Index < 0 Then
            Index = 0
        End If
        Return (Index + 1) * m_Interval
    End Function

#End Region

#Region "Depth"

    ''' <summary>
    ''' Depth of one sample, converted to feet according to Common.UnitFeet.
    ''' </summary>
    Public Function GetDepth(ByVal Index As Long) As Single
        Return GetDepth(Index, False)
    End Function
    ''' <summary>
    ''' An empty track returns Nothing, which is 0 for Single. The index is clamped to the first or
    ''' last sample, so out-of-range indices repeat the end values. The five digits are centimetres,
    ''' so "01234" gives 12.34 m.
    ''' </summary>
    Public Function GetDepth(ByVal Index As Long, ByVal Metric As Boolean) As Single
        Dim Value As Single


        If m_ProfileString1 = "" Then
            Return Nothing
        End If

        m_ProfilePoints1 = Len(m_ProfileString1) / m_BlockLength1
        If Index >= m_ProfilePoints1 Then
            Index = m_ProfilePoints1 - 1
        End If
        If Index < 0 Then
            Index = 0
        End If

        Dim IStart As Long = (Index * m_BlockLength1) + 1
        Dim Block As String = Mid(m_ProfileString1, IStart, m_BlockLength1)

        ' Block is empty only when the start lies past the end of the string, and Value then stays
        ' 0.
        If Block.Length > 0 Then
            Value = CSng(Math.Round(CDbl(Mid(Block, 1, 5)) / 100, 2))
        End If

        If Common.UnitFeet AndAlso Metric = False Then
            Return Units.ToFeet(Value)
        End If
        Return Value
    End Function
    Public Function GetDepth(ByVal Divetime As TimeSpan) As Single
        Return GetDepth(Divetime, False)
    End Function
    ''' <summary>
    ''' Depth at any time. Seconds2 is the time in sample units, so 17 s at a 5 s interval is 3.4,
    ''' bracketed by samples 3 and 4. Both indices and their depths go to Interpolate.SixValues. At
    ''' an exact sample time both brackets are the same index, and indices past the end are clamped
    ''' by the index overload.
    ''' </summary>
    Public Function GetDepth(ByVal Divetime As TimeSpan, ByVal Metric As Boolean) As Single

        If m_ProfileString1 = "" OrElse m_Interval = 0 Then
            Return Nothing
        End If

        Dim Seconds2 As Single = Divetime.TotalSeconds / m_Interval

        ' Find the next lower and next upper profile point
        Dim LowerIndex As Integer = Math.Floor(Seconds2)
        Dim UpperIndex As Integer = Math.Ceiling(Seconds2)
        ' Retrieve the depth of the lower and upper profile point
        Dim LowerValue As Single = GetDepth(LowerIndex, Metric)
        Dim UpperValue As Single = GetDepth(UpperIndex, Metric)
        ' Interpolate the depth for the given seconds.
        Return Interpolate.SixValues(LowerIndex, Seconds2, UpperIndex, LowerValue, UpperValue)
    End Function


#End Region

#Region "Warning"

    ''' <summary>
    ''' Returns characters 6 to 10 of the block, the five flag characters, in the same form
    ''' Append1(Single, String) accepts. An empty track gives an empty string.
    ''' </summary>
    Public Function GetWarningString(ByVal Index As Long) As String
        If m_ProfileString1 = "" Then
            Return ""
        End If
        m_ProfilePoints1 = Len(m_ProfileString1) / m_BlockLength1

        If Index >= m_ProfilePoints1 Then
            Index = m_ProfilePoints1 - 1
        End If
        If Index < 0 Then
            Index = 0
        End If

        Dim IStart As Long = (Index * m_BlockLength1) + 1
        Dim Block As String = Mid(m_ProfileString1, IStart, m_BlockLength1)

        Block = Mid(Block, 6, 5)

        Return Block
    End Function

    ''' <summary>
    ''' True if any of RBT, Ascent, DecoIgnored or Work is set at Index. The Deco flag at position 6
    ''' is not part of this test.
    ''' </summary>
    Public Function IsWarning(ByVal Index As Long) As Boolean
        If IsWarning(Index, eWarningType.RBT) _
         OrElse IsWarning(Index, eWarningType.Ascent) _
         OrElse IsWarning(Index, eWarningType.DecoIgnored) _
         OrElse IsWarning(Index, eWarningType.Work) Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Reads the single character at position WarningType inside the clamped block and compares it
    ''' numerically with 1; a non-digit there makes CDbl throw. An empty track or block gives False.
    ''' </summary>
    Public Function IsWarning(ByVal Index As Long, ByVal WarningType As eWarningType) As Boolean
        If m_ProfileString1 = "" Then
            Return False
        End If
        m_ProfilePoints1 = Len(m_ProfileString1) / m_BlockLength1

        If Index >= m_ProfilePoints1 Then
            Index = m_ProfilePoints1 - 1
        End If
        If Index < 0 Then
            Index = 0
        End If

        Dim IStart As Long = (Index * m_BlockLength1) + 1
        Dim Block As String = Mid(m_ProfileString1, IStart, m_BlockLength1)
        If Block.Length > 0 Then
            Return (CDbl(Mid(Block, WarningType, 1)) = 1)
        End If
        Return Nothing
    End Function

#End Region

#Region "Temperature"

    Public Function GetTemperature(ByVal Index As Long) As Single
        Return GetTemperature(Index, False)
    End Function
    ''' <summary>
    ''' Temperature in tenths from characters 1 to 3, so "215" gives 21.5. It is converted to
    ''' Fahrenheit only when Common.UnitFahrenh is set and Metric is False.
    ''' </summary>
    Public Function GetTemperature(ByVal Index As Long, ByVal Metric As Boolean) As Single

        Dim Value As Single

        If m_ProfileString2 = "" Then
            Return Nothing
        End If
        m_ProfilePoints2 = Len(m_ProfileString2) / m_BlockLength2

        If Index >= m_ProfilePoints2 Then
            Index = m_ProfilePoints2 - 1
        End If
        If Index < 0 Then
            Index = 0
        End If

        Dim IStart As Long = (Index * m_BlockLength2) + 1
        Dim Block As String = Mid(m_ProfileString2, IStart, m_BlockLength2)
        If Block.Length > 0 Then
            Value = CSng(Math.Round(CDbl(Mid(Block, 1, 3)) / 10, 2))
        End If

        If Common.UnitFahrenh AndAlso Metric = False Then
            Return Units.ToFahrenheit(Value)
        End If
        Return Value
    End Function
    Public Function GetTemperature(ByVal Divetime As TimeSpan) As Single
        Return GetTemperature(Divetime, False)
    End Function
    ''' <summary>
    ''' Same bracketing of the time between two samples as the TimeSpan depth lookup, applied to
    ''' track 2.
    ''' </summary>
    Public Function GetTemperature(ByVal Divetime As TimeSpan, ByVal Metric As Boolean) As Single

        If m_ProfileString2 = "" OrElse m_Interval = 0 Then
            Return Nothing
        End If

        Dim Seconds2 As Single = Divetime.TotalSeconds / m_Interval

        ' Find the next lower and next upper profile point
        Dim LowerIndex As Integer = Math.Floor(Seconds2)
        Dim UpperIndex As Integer = Math.Ceiling(Seconds2)
        ' Retrieve the temperature of the lower and upper profile point
        Dim LowerValue As Single = GetTemperature(LowerIndex, Metric)
        Dim UpperValue As Single = GetTemperature(UpperIndex, Metric)
        ' Interpolate the temperature for the given seconds.
        Return Interpolate.SixValues(LowerIndex, Seconds2, UpperIndex, LowerValue, UpperValue)
    End Function

#End Region

#Region "Press1"

    Public Function GetPress1(ByVal Index As Long) As Single
        Return GetPress1(Index, False)
    End Function
    ''' <summary>
    ''' First-tank pressure from characters 4 to 7 of track 2, in tenths, so "2000" gives 200.0. It
    ''' is converted to psi when Common.UnitPsi is set and Metric is False.
    ''' </summary>
    Public Function GetPress1(ByVal Index As Long, ByVal Metric As Boolean) As Single
        Dim Value As Single

        If m_ProfileString2 = "" Then
            Return Nothing
        End If
        m_ProfilePoints2 = Len(m_ProfileString2) / m_BlockLength2

        If Index >= m_ProfilePoints2 Then
            Index = m_ProfilePoints2 - 1
        End If
        If Index < 0 Then
            Index = 0
        End If

        Dim IStart As Long = (Index * m_BlockLength2) + 1
        Dim Block As String = Mid(m_ProfileString2, IStart, m_BlockLength2)
        If Block.Length > 0 Then
            Value = CSng(Math.Round(CDbl(Mid(Block, 4, 4)) / 10, 2))
        End If

        If Common.UnitPsi AndAlso Metric = False Then
            Return Units.ToPSI(Value)
        End If
        Return Value
    End Function

#End Region

#Region "Press2"

    ''' <summary>
    ''' Second pressure from characters 1 to 4 of track 3, in tenths. It is always converted when
    ''' Common.UnitPsi is set, since there is no Metric parameter.
    ''' </summary>
    Public Function GetPress2(ByVal Index As Long) As Single
        Dim Value As Single
        If m_ProfileString3 = "" Then
            Return Nothing
        End If

        m_ProfilePoints3 = Len(m_ProfileString3) / m_BlockLength3
        If Index >= m_ProfilePoints3 Then
            Index = m_ProfilePoints3 - 1
        End If

        If Index < 0 Then
            Index = 0
        End If

        Dim IStart As Long = (Index * m_BlockLength3) + 1
        Dim Block As String = Mid(m_ProfileString3, IStart, m_BlockLength3)

        If Block.Length > 0 Then
            Value = CSng(Math.Round(CDbl(Mid(Block, 1, 4)) / 10, 2))
        End If

        If Common.UnitPsi Then
            Return Units.ToPSI(Value)
        End If
        Return Value
    End Function

#End Region

#Region "Press3"

    ''' <summary>
    ''' Third pressure from characters 5 to 8 of track 3, with the same scaling and conversion as
    ''' the second.
    ''' </summary>
    Public Function GetPress3(ByVal Index As Long) As Single
        Dim Value As Single
        If m_ProfileString3 = "" Then
            Return Nothing
        End If

        m_ProfilePoints3 = Len(m_ProfileString3) / m_BlockLength3
        If Index >= m_ProfilePoints3 Then
            Index = m_ProfilePoints3 - 1
        End If

        If Index < 0 Then
            Index = 0
        End If

        Dim IStart As Long = (Index * m_BlockLength3) + 1
        Dim Block As String = Mid(m_ProfileString3, IStart, m_BlockLength3)

        If Block.Length > 0 Then
            Value = CSng(Math.Round(CDbl(Mid(Block, 5, 4)) / 10, 2))
        End If

        If Common.UnitPsi Then
            Return Units.ToPSI(Value)
        End If
        Return Value
    End Function

#End Region

#Region "RBT"

    ''' <summary>
    ''' RBT as a whole number from characters 9 to 11 of track 2, without unit conversion.
    ''' </summary>
    Public Function GetRBT(ByVal Index As Long) As Single
        If m_ProfileString2 = "" Then
            Return Nothing
        End If

        Dim Value As Single
        Dim IStart As Long
        Dim Length As Integer = Len(m_ProfileString2)

        m_ProfilePoints2 = Len(m_ProfileString2) / m_BlockLength2
        If Index >= m_ProfilePoints2 Then
            Index = m_ProfilePoints2 - 1
        End If
        If Index < 0 Then
            Index = 0
        End If

        IStart = (Index * m_BlockLength2) + 1
        Dim Block As String = Mid(m_ProfileString2, IStart, m_BlockLength2)
        If Block.Length > 0 Then
            Value = CSng(Mid(Block, 9, 3))
        End If

        Return Value
    End Function

#End Region

#Region "Heartrate"

    ''' <summary>
    ''' Heart rate as a whole number from characters 9 to 11 of track 3.
    ''' </summary>
    Public Function GetHeartrate(ByVal Index As Long) As Single
        Dim Value As Single
        If m_ProfileString3 = "" Then
            Return Nothing
        End If

        m_ProfilePoints3 = Len(m_ProfileString3) / m_BlockLength3
        If Index >= m_ProfilePoints3 Then
            Index = m_ProfilePoints3 - 1
        End If

        If Index < 0 Then
            Index = 0
        End If

        Dim IStart As Long = (Index * m_BlockLength3) + 1
        Dim Block As String = Mid(m_ProfileString3, IStart, m_BlockLength3)
        If Block.Length > 0 Then
            Value = CSng(Mid(Block, 9, 3))
        End If
        Return Value
    End Function

#End Region

#Region "TankID"

    ''' <summary>
    ''' Tank number from character 8 of the track-2 block; an empty track gives 0, the same as a
    ''' sample on tank 0. It refreshes both the track-1 and track-2 counts, and the callers below
    ''' rely on the fresh m_ProfilePoints2 right after calling it.
    ''' </summary>
    Public Function GetTankID(ByVal Index As Long) As Integer
        If m_ProfileString2 = "" Then
            Return Nothing
        End If

        Dim Value As Integer

        m_ProfilePoints1 = Len(m_ProfileString1) / m_BlockLength1
        m_ProfilePoints2 = Len(m_ProfileString2) / m_BlockLength2

        If Index >= m_ProfilePoints2 Then
            Index = m_ProfilePoints2 - 1
        End If

        If Index < 0 Then
            Index = 0
        End If

        Dim IStart As Long = (Index * m_BlockLength2) + 1
        Dim Block As String = Mid(m_ProfileString2, IStart, m_BlockLength2)
        If Block.Length > 0 Then
            Value = Mid(Block, 8, 1)
        End If

        Return Value
    End Function

    ''' <summary>
    ''' Returns the sample nearest to AtIndex whose tank digit differs from the one at AtIndex. If
    ''' no change is found, IndexFoundBefore stays 0 and IndexFoundAfter stays the last index, and a
    ''' tie goes to the later index. For tanks 1111122222 and AtIndex 3, Before is 0 and After is 5;
    ''' 3 - 0 is not less than 5 - 3, so 5 is returned. AtIndex must lie inside track 2, because the
    ''' loops use it unclamped.
    ''' </summary>
    Public Function GetGasSwitchNear(ByVal AtIndex As Long) As Long
        If m_ProfileString2 = "" Then
            Return Nothing
        End If

        Dim TankID As String
        Dim idx As Long
        Dim ProfilePosition As Integer
        Dim IndexFoundBefore As Long = Nothing

        Dim IndexFoundAfter As Long

        ' The clamped tank digit at AtIndex, held as text so it can be compared with the single
        ' characters Substring reads at 0-based offset 7, which is the eighth character of each
        ' block.
        Dim CompareTankID As String = GetTankID(AtIndex)
        ' GetTankID has recounted profile 2, so the forward side starts at its last sample.
        IndexFoundAfter = m_ProfilePoints2 - 1

        ' Start with the profile position BEFORE the search position
        For idx = AtIndex To 0 Step -1
            ProfilePosition = (idx * m_BlockLength2)
            TankID = m_ProfileString2.Substring(ProfilePosition + 7, 1)
            ' If TankID differs, then we found an gas switch
            If CompareTankID <> TankID Then
                IndexFoundBefore = idx
                Exit For
            End If
        Next

        ' Now cover the profile positions AFTER the search position
        For idx = AtIndex + 1 To m_ProfilePoints2 - 1
            ProfilePosition = (idx * m_BlockLength2)
            TankID = m_ProfileString2.Substring(ProfilePosition + 7, 1)
            ' If TankID differs, then we found an gas switch
            If CompareTankID <> TankID Then
                IndexFoundAfter = idx
                Exit For
            End If
        Next

        If AtIndex - IndexFoundBefore < IndexFoundAfter - AtIndex Then
            Return IndexFoundBefore
        End If
        Return IndexFoundAfter

    End Function

#End Region

#Region "Compass"

    ''' <summary>
    ''' Compass from characters 12 to 14 of track 3.
    ''' </summary>
    Public Function GetCompass(ByVal Index As Long) As Single
        Dim Value As Single
        If m_ProfileString3 = "" Then
            Return Nothing
        End If

        m_ProfilePoints3 = Len(m_ProfileString3) / m_BlockLength3
        If Index >= m_ProfilePoints3 Then
            Index = m_ProfilePoints3 - 1
        End If

        If Index < 0 Then
            Index = 0
        End If

        Dim IStart As Long = (Index * m_BlockLength3) + 1
        Dim Block As String = Mid(m_ProfileString3, IStart, m_BlockLength3)
        If Block.Length > 0 Then
            Value = CSng(Mid(Block, 12, 3))
        End If
        Return Value
    End Function

#End Region

#Region "DecoTime"

    ''' <summary>
    ''' Deco time from characters 1 to 3 of track 4, converted implicitly from text to Integer.
    ''' </summary>
    Public Function GetDecoTime(ByVal Index As Long) As Integer
        Dim Value As Integer
        If m_ProfileString4 = "" Then
            Return Nothing
        End If

        m_ProfilePoints4 = Len(m_ProfileString4) / m_BlockLength4
        If Index >= m_ProfilePoints4 Then
            Index = m_ProfilePoints4 - 1
        End If

        If Index < 0 Then
            Index = 0
        End If

        Dim IStart As Long = (Index * m_BlockLength4) + 1
        Dim Block As String = Mid(m_ProfileString4, IStart, m_BlockLength4)
        If Block.Length > 0 Then
            Value = Mid(Block, 1, 3)
        End If
        Return Value
    End Function

#End Region

#Region "StopTime"

    ''' <summary>
    ''' Stop time from characters 4 to 6 of track 4.
    ''' </summary>
    Public Function GetStopTime(ByVal Index As Long) As Integer
        Dim Value As Integer
        If m_ProfileString4 = "" Then
            Return Nothing
        End If

        m_ProfilePoints4 = Len(m_ProfileString4) / m_BlockLength4
        If Index >= m_ProfilePoints4 Then
            Index = m_ProfilePoints4 - 1
        End If

        If Index < 0 Then
            Index = 0
        End If

        Dim IStart As Long = (Index * m_BlockLength4) + 1
        Dim Block As String = Mid(m_ProfileString4, IStart, m_BlockLength4)
        If Block.Length > 0 Then
            Value = Mid(Block, 4, 3)
        End If
        Return Value
    End Function

#End Region

#Region "StopDepth"

    Public Function GetStopDepth(ByVal Index As Long) As Integer
        Return GetStopDepth(Index, False)
    End Function
    ''' <summary>
    ''' Stop depth in whole metres from characters 7 to 9 of track 4. The feet result is returned as
    ''' Integer, so it is rounded to a whole number.
    ''' </summary>
    Public Function GetStopDepth(ByVal Index As Long, ByVal Metric As Boolean) As Integer
        Dim Value As Integer
        If m_ProfileString4 = "" Then
            Return Nothing
        End If

        m_ProfilePoints4 = Len(m_ProfileString4) / m_BlockLength4
        If Index >= m_ProfilePoints4 Then
            Index = m_ProfilePoints4 - 1
        End If

        If Index < 0 Then
            Index = 0
        End If

        Dim IStart As Long = (Index * m_BlockLength4) + 1
        Dim Block As String = Mid(m_ProfileString4, IStart, m_BlockLength4)
        If Block.Length > 0 Then
            Value = Mid(Block, 7, 3)
        End If

        If Common.UnitFeet AndAlso Metric = False Then
            Return Units.ToFeet(Value)
        End If
        Return Value
    End Function

#End Region

#Region "ppO2"
    ''' <summary>
    ''' Sensor 1, 2 or 3 selects characters 1 to 3, 4 to 6 or 7 to 9 of the track-5 block, in
    ''' hundredths, so "130" gives 1.3. Any other sensor number returns 0.
    ''' </summary>
    Public Function GetPPO2(ByVal Index As Long, ByVal Sensor As Integer) As Single
        Dim Value As Single

        If m_ProfileString5 = "" Then
            Return Nothing
        End If
        m_ProfilePoints5 = Len(m_ProfileString5) / m_BlockLength5

        If Index >= m_ProfilePoints5 Then
            Index = m_ProfilePoints5 - 1
        End If
        If Index < 0 Then
            Index = 0
        End If

        Dim IStart As Long = (Index * m_BlockLength5) + 1
        Dim Block As String = Mid(m_ProfileString5, IStart, m_BlockLength5)
        Select Case Sensor
            Case 1
                If Block.Length > 0 Then
                    Value = CSng(Math.Round(CDbl(Mid(Block, 1, 3)) / 100, 2))
                End If

            Case 2
                If Block.Length > 0 Then
                    Value = CSng(Math.Round(CDbl(Mid(Block, 4, 3)) / 100, 2))
                End If
            Case 3
                If Block.Length > 0 Then
                    Value = CSng(Math.Round(CDbl(Mid(Block, 7, 3)) / 100, 2))
                End If
        End Select
        Return Value
    End Function

#End Region

#Region "OTU"

    ''' <summary>
    ''' OTU from characters 10 to 13 of track 5, in tenths rounded to one decimal.
    ''' </summary>
    Public Function GetOTU(ByVal Index As Long) As Single
        Dim Value As Single
        If m_ProfileString5 = "" Then
            Return Nothing
        End If

        m_ProfilePoints5 = Len(m_ProfileString5) / m_BlockLength5
        If Index >= m_ProfilePoints5 Then
            Index = m_ProfilePoints5 - 1
        End If

        If Index < 0 Then
            Index = 0
        End If

        Dim IStart As Long = (Index * m_BlockLength5) + 1
        Dim Block As String = Mid(m_ProfileString5, IStart, m_BlockLength5)
        If Block.Length > 0 Then
            Value = CSng(Math.Round(CDbl(Mid(Block, 10, 4)) / 10, 1))
        End If
        Return Value
    End Function

#End Region

#Region "CNS"

    ''' <summary>
    ''' CNS from characters 14 to 17 of track 5, in tenths rounded to one decimal.
    ''' </summary>
    Public Function GetCNS(ByVal Index As Long) As Single
        Dim Value As Single
        If m_ProfileString5 = "" Then
            Return Nothing
        End If

        m_ProfilePoints5 = Len(m_ProfileString5) / m_BlockLength5
        If Index >= m_ProfilePoints5 Then
            Index = m_ProfilePoints5 - 1
        End If

        If Index < 0 Then
            Index = 0
        End If

        Dim IStart As Long = (Index * m_BlockLength5) + 1
        Dim Block As String = Mid(m_ProfileString5, IStart, m_BlockLength5)
        If Block.Length > 0 Then
            Value = CSng(Math.Round(CDbl(Mid(Block, 14, 4)) / 10, 1))
        End If
        Return Value
    End Function

#End Region

#Region "Setpoint"

    ''' <summary>
    ''' Setpoint from characters 18 to 19 in tenths, so "13" gives 1.3.
    ''' </summary>
    Public Function GetSetpoint(ByVal Index As Long) As Single
        Dim Value As Single
        If m_ProfileString5 = "" Then
            Return Nothing
        End If

        m_ProfilePoints5 = Len(m_ProfileString5) / m_BlockLength5
        If Index >= m_ProfilePoints5 Then
            Index = m_ProfilePoints5 - 1
        End If

        If Index < 0 Then
            Index = 0
        End If

        Dim IStart As Long = (Index * m_BlockLength5) + 1
        Dim Block As String = Mid(m_ProfileString5, IStart, m_BlockLength5)
        If Block.Length > 0 Then
            Value = CSng(Math.Round(CDbl(Mid(Block, 18, 2)) / 10, 1))
        End If
        Return Value
    End Function

#End Region


#End Region

#Region "Set"

#Region "Depth"

    ''' <summary>
    ''' Writes a depth given in display units: it is converted to metres when Common.UnitFeet is
    ''' set, then stored in centimetres over characters 1 to 5. An empty track 1 is built first with
    ''' CreateEmptyProfile(1). The Mid statement replaces exactly five characters in place, so the
    ''' block length never changes, and a longer text is cut to its first five characters.
    ''' </summary>
    Public Sub SetDepth(ByVal Index As Integer, ByVal Value As Single)
        If m_ProfileString1 = "" Then
            CreateEmptyProfile(1)
        End If

        If Common.UnitFeet Then
            Value = Units.ToMeter(Value)
        End If

        m_ProfilePoints1 = Len(m_ProfileString1) / m_BlockLength1
        If Index >= m_ProfilePoints1 Then
            Index = m_ProfilePoints1 - 1
        End If
        If Index < 0 Then
            Index = 0
        End If

        ' The index is clamped as in the getters, so a write past the end lands on the last
        ' sample.
        Dim IStart As Long = (Index * m_BlockLength1) + 1
        Mid(m_ProfileString1, IStart, 5) = (Value * 100).ToString("00000")
    End Sub

#End Region

#Region "Warning"
    ''' <summary>
    ''' The flag's position is the 0-based block start plus the enum value, which is 1-based within
    ''' the block. Together they give the 1-based position the Mid statement needs; for example,
    ''' Index 2 with RBT gives 24 + 7 = 31.
    ''' </summary>
    Public Sub SetWarning(ByVal Index As Integer, ByVal Value As Boolean, ByVal WarningType As eWarningType)
        If m_ProfileString1 = "" Then
            CreateEmptyProfile(1)
        End If
        m_ProfilePoints1 = Len(m_ProfileString1) / m_BlockLength1

        If Index >= m_ProfilePoints1 Then
            Index = m_ProfilePoints1 - 1
        End If
        If Index < 0 Then
            Index = 0
        End If

        Dim IStartBlock As Long = (Index * m_BlockLength1)
        Dim IStart As Long = IStartBlock + WarningType
        Mid(m_ProfileString1, IStart, 1) = Converter.Format.ToBooleanString(Value, "1", "0")
    End Sub
#End Region

#Region "Temperature"

    ''' <summary>
    ''' Temperature in display units, converted to Celsius when Common.UnitFahrenh is set and stored
    ''' in tenths over characters 1 to 3. There is no Metric overload.
    ''' </summary>
    Public Sub SetTemperature(ByVal Index As Integer, ByVal Value As Single)
        If m_ProfileString2 = "" Then
            CreateEmptyProfile(2)
        End If

        If Common.UnitFahrenh Then
            Value = Units.ToCelsius(Value)
        End If

        m_ProfilePoints2 = Len(m_ProfileString2) / m_BlockLength2

        If Index >= m_ProfilePoints2 Then
            Index = m_ProfilePoints2 - 1
        End If
        If Index < 0 Then
            Index = 0
        End If

        Dim IStart As Long = (Index * m_BlockLength2) + 1
        Mid(m_ProfileString2, IStart, 3) = (Value * 10).ToString("000")
    End Sub

#End Region

#Region "Press1"

    Public Sub SetPress1(ByVal Index As Integer, ByVal Value As Single)
        SetPress1(Index, Value, False)
    End Sub
    ''' <summary>
    ''' Stored in tenths of bar at characters 4 to 7, with the + 4 giving the 1-based start of that
    ''' field. Input is converted from psi only when Common.UnitPsi is set and Metric is False.
    ''' </summary>
    Public Sub SetPress1(ByVal Index As Integer, ByVal Value As Single, ByVal Metric As Boolean)
        If m_ProfileString2 = "" Then
            CreateEmptyProfile(2)
        End If

        If Common.UnitPsi AndAlso Metric = False Then
            Value = Units.ToBar(Value)
        End If

        m_ProfilePoints2 = Len(m_ProfileString2) / m_BlockLength2
        If Index >= m_ProfilePoints2 Then
            Index = m_ProfilePoints2 - 1
        End If
        If Index < 0 Then
            Index = 0
        End If

        Dim IStart As Long = (Index * m_BlockLength2) + 4
        Mid(m_ProfileString2, IStart, 4) = (Value * 10).ToString("0000")
    End Sub

#End Region

#Region "TankID"

    ''' <summary>
    ''' Sets the tank character, number 8, of every track-2 block to TankID. The loop bound is the
    ''' cached m_ProfilePoints2, which this overload does not recount, so it must match the string;
    ''' CreateEmptyProfile recounts it when it builds the track. The Mid statement writes only the
    ''' first character of the text.
    ''' </summary>
    Public Sub SetTankID(ByVal TankID As Integer)
        If m_ProfileString2 = "" Then
            CreateEmptyProfile(2)
        End If

        Dim Block As String = TankID.ToString
        Dim BlockPosition As Integer
        Dim IStart As Long

        For i As Long = 0 To m_ProfilePoints2 - 1
            BlockPosition = i * m_BlockLength2
            IStart = BlockPosition + 8
            Mid(m_ProfileString2, IStart, 1) = Block
        Next


    End Sub
    ''' <summary>
    ''' Writes the first digit of Value into the tank character of one clamped sample.
    ''' </summary>
    Public Sub SetTankID(ByVal Index As Integer, ByVal Value As Integer)
        If m_ProfileString2 = "" Then
            CreateEmptyProfile(2)
        End If

        Dim Block As String = Value.ToString("0")

        m_ProfilePoints2 = Len(m_ProfileString2) / m_BlockLength2
        If Index >= m_ProfilePoints2 Then
            Index = m_ProfilePoints2 - 1
        End If

        If Index < 0 Then
            Index = 0
        End If

        Dim IStart As Long = (Index * m_BlockLength2) + 8
        Mid(m_ProfileString2, IStart, 1) = Block
    End Sub
    
    ''' <summary>
    ''' Relabels the run of equal tank digits around Index. Walking back from Index, each sample
    ''' with the same digit as Index gets FromTankID, stopping at the first different one; the run
    ''' starting at Index + 1 then gets ToTankID. For tanks 1111122222, Index 4, From 3 and To 4,
    ''' indices 0 to 4 become 3 and 5 to 9 become 4. The 0-based Substring offset 7 is raised by one
    ''' for the Mid statement.
    ''' </summary>
    Public Sub SetTankID(ByVal Index As Long, ByVal FromTankID As Integer, ByVal ToTankID As Integer)
        If m_ProfileString2 = "" Then
            CreateEmptyProfile(2)
        End If

        ' Read before any write, so the backward walk compares against the original digit.
        Dim CompareTankID As String = GetTankID(Index)

        Dim TankID As String
        Dim ProfilePosition As Integer
        Dim IStart As Long

        ' Start with the profile position BEFORE the search position
        For idx As Long = Index To 0 Step -1
            ProfilePosition = (idx * m_BlockLength2)
            IStart = ProfilePosition + 7
            TankID = m_ProfileString2.Substring(IStart, 1)
            ' If TankID is the one we are looking for, then change it.
            If CompareTankID = TankID Then
                IStart += 1
                Mid(m_ProfileString2, IStart, 1) = FromTankID.ToString
            Else
                Exit For
            End If
        Next

        ' Read after the backward loop, which only touched indices up to Index. GetTankID also
        ' clamps Index + 1 and recounts m_ProfilePoints2 for the forward loop's bound; if Index is
        ' the last sample, the forward loop does not run.
        CompareTankID = GetTankID(Index + 1)

        ' Now cover the profile positions AFTER the search position
        For idx As Long = Index + 1 To m_ProfilePoints2 - 1
            ProfilePosition = (idx * m_BlockLength2)
            IStart = ProfilePosition + 7
            TankID = m_ProfileString2.Substring(IStart, 1)
            ' If TankID is the one we are looking for, then change it.
            If CompareTankID = TankID Then
                IStart += 1
                Mid(m_ProfileString2, IStart, 1) = ToTankID.ToString
            Else
                Exit For
            End If
        Next
    End Sub

#End Region

#Region "RBT"

    ''' <summary>
    ''' RBT as three digits at characters 9 to 11 of track 2, without conversion.
    ''' </summary>
    Public Sub SetRBT(ByVal Index As Integer, ByVal Value As Integer)
        If m_ProfileString2 = "" Then
            CreateEmptyProfile(2)
        End If

        m_ProfilePoints2 = Len(m_ProfileString2) / m_BlockLength2
        If Index >= m_ProfilePoints2 Then
            Index = m_ProfilePoints2 - 1
        End If

        If Index < 0 Then
            Index = 0
        End If

        Dim IStart As Long = (Index * m_BlockLength2) + 9
        Mid(m_ProfileString2, IStart, 3) = Value.ToString("000")
    End Sub

#End Region

#Region "Press2"

    Public Sub SetPress2(ByVal Index As Integer, ByVal Value As Single)
        SetPress2(Index, Value, False)
    End Sub
    ''' <summary>
    ''' Second pressure in tenths of bar at characters 1 to 4 of track 3. Psi input is converted
    ''' unless Metric is True.
    ''' </summary>
    Public Sub SetPress2(ByVal Index As Integer, ByVal Value As Single, ByVal Metric As Boolean)
        If m_ProfileString3 = "" Then
            CreateEmptyProfile(3)
        End If
     
        If Common.UnitPsi AndAlso Metric = False Then
            Value = Units.ToBar(Value)
        End If

        m_ProfilePoints3 = Len(m_ProfileString3) / m_BlockLength3
        If Index >= m_ProfilePoints3 Then
            Index = m_ProfilePoints3 - 1
        End If
        If Index < 0 Then
            Index = 0
        End If

        Dim IStart As Long = (Index * m_BlockLength3) + 1
        Mid(m_ProfileString3, IStart, 4) = (Value * 10).ToString("0000")
    End Sub

#End Region

#Region "Press3"

    Public Sub SetPress3(ByVal Index As Integer, ByVal Value As Single)
        SetPress3(Index, Value, False)
    End Sub
    ''' <summary>
    ''' Third pressure at characters 5 to 8 of track 3, with the same conversion rule.
    ''' </summary>
    Public Sub SetPress3(ByVal Index As Integer, ByVal Value As Single, ByVal Metric As Boolean)
        If m_ProfileString3 = "" Then
            CreateEmptyProfile(3)
        End If

        If Common.UnitPsi AndAlso Metric = False Then
            Value = Units.ToBar(Value)
        End If

        m_ProfilePoints3 = Len(m_ProfileString3) / m_BlockLength3
        If Index >= m_ProfilePoints3 Then
            Index = m_ProfilePoints3 - 1
        End If
        If Index < 0 Then
            Index = 0
        End If

        Dim IStart As Long = (Index * m_BlockLength3) + 5
        Mid(m_ProfileString3, IStart, 4) = (Value * 10).ToString("0000")
    End Sub

#End Region

#Region "Heartrate"

    ''' <summary>
    ''' Heart rate as three digits at characters 9 to 11 of track 3.
    ''' </summary>
    Public Sub SetHeartrate(ByVal Index As Integer, ByVal Value As Integer)
        If m_ProfileString3 = "" Then
            CreateEmptyProfile(3)
        End If

        m_ProfilePoints3 = Len(m_ProfileString3) / m_BlockLength3
        If Index >= m_ProfilePoints3 Then
            Index = m_ProfilePoints3 - 1
        End If

        If Index < 0 Then
            Index = 0
        End If
        Dim IStart As Long = (Index * m_BlockLength3) + 9
        Mid(m_ProfileString3, IStart, 3) = Value.ToString("000")
    End Sub

#End Region

#Region "Compass"

    ''' <summary>
    ''' Compass as three digits at characters 12 to 14 of track 3.
    ''' </summary>
    Public Sub SetCompass(ByVal Index As Integer, ByVal Value As Integer)

        If m_ProfileString3 = "" Then
            CreateEmptyProfile(3)
        End If

        m_ProfilePoints3 = Len(m_ProfileString3) / m_BlockLength3
        If Index >= m_ProfilePoints3 Then
            Index = m_ProfilePoints3 - 1
        End If

        If Index < 0 Then
            Index = 0
        End If

        Dim IStart As Long = (Index * m_BlockLength3) + 12
        Mid(m_ProfileString3, IStart, 3) = Value.ToString("000")
    End Sub

#End Region

#Region "DecoTime"

    ''' <summary>
    ''' Deco time as three digits at characters 1 to 3 of track 4.
    ''' </summary>
    Public Sub SetDecoTime(ByVal Index As Integer, ByVal Value As Integer)

        If m_ProfileString4 = "" Then
            CreateEmptyProfile(4)
        End If

        m_ProfilePoints4 = Len(m_ProfileString4) / m_BlockLength4
        If Index >= m_ProfilePoints4 Then
            Index = m_ProfilePoints4 - 1
        End If

        If Index < 0 Then
            Index = 0
        End If

        Dim IStart As Long = (Index * m_BlockLength4) + 1
        Mid(m_ProfileString4, IStart, 3) = Value.ToString("000")
    End Sub

#End Region

#Region "StopTime"

    ''' <summary>
    ''' Stop time as three digits at characters 4 to 6 of track 4.
    ''' </summary>
    Public Sub SetStopTime(ByVal Index As Integer, ByVal Value As Integer)

        If m_ProfileString4 = "" Then
            CreateEmptyProfile(4)
        End If

        m_ProfilePoints4 = Len(m_ProfileString4) / m_BlockLength4
        If Index >= m_ProfilePoints4 Then
            Index = m_ProfilePoints4 - 1
        End If

        If Index < 0 Then
            Index = 0
        End If

        Dim IStart As Long = (Index * m_BlockLength4) + 4
        Mid(m_ProfileString4, IStart, 3) = Value.ToString("000")
    End Sub

#End Region

#Region "StopDepth"

    ''' <summary>
    ''' Stop depth in whole metres at characters 7 to 9. A feet value is converted with
    ''' Units.ToMeter and rounded to Integer when it is assigned back to Value.
    ''' </summary>
    Public Sub SetStopDepth(ByVal Index As Integer, ByVal Value As Integer)

        If m_ProfileString4 = "" Then
            CreateEmptyProfile(4)
        End If

        If Common.UnitFeet Then
            Value = Units.ToMeter(Value)
        End If

        m_ProfilePoints4 = Len(m_ProfileString4) / m_BlockLength4
        If Index >= m_ProfilePoints4 Then
            Index = m_ProfilePoints4 - 1
        End If

        If Index < 0 Then
            Index = 0
        End If

        Dim IStart As Long = (Index * m_BlockLength4) + 7
        Mid(m_ProfileString4, IStart, 3) = Value.ToString("000")
    End Sub

#End Region

#Region "ppO2"

    ''' <summary>
    ''' Sensor 1, 2 or 3 selects the field start 1, 4 or 7 within the block, and the value is stored
    ''' in hundredths. Any other Sensor leaves IStart at 0, which the Mid statement rejects with an
    ''' exception.
    ''' </summary>
    Public Sub SetPPO2(ByVal Index As Integer, ByVal Value As Single, ByVal Sensor As Integer)

        If m_ProfileString5 = "" Then
            CreateEmptyProfile(5)
        End If

        m_ProfilePoints5 = Len(m_ProfileString5) / m_BlockLength5
        If Index >= m_ProfilePoints5 Then
            Index = m_ProfilePoints5 - 1
        End If

        If Index < 0 Then
            Index = 0
        End If
        Dim IStart As Long
        Select Case Sensor
            Case 1
                IStart = (Index * m_BlockLength5) + 1
            Case 2
                IStart = (Index * m_BlockLength5) + 4
            Case 3
                IStart = (Index * m_BlockLength5) + 7
        End Select

        Mid(m_ProfileString5, IStart, 3) = (Value * 100).ToString("000")
    End Sub

#End Region

#Region "OTU"

    ''' <summary>
    ''' OTU in tenths as four digits at characters 10 to 13 of track 5.
    ''' </summary>
    Public Sub SetOTU(ByVal Index As Integer, ByVal Value As Single)

        If m_ProfileString5 = "" Then
            CreateEmptyProfile(5)
        End If

        m_ProfilePoints5 = Len(m_ProfileString5) / m_BlockLength5
        If Index >= m_ProfilePoints5 Then
            Index = m_ProfilePoints5 - 1
        End If

        If Index < 0 Then
            Index = 0
        End If
        Dim IStart As Long = (Index * m_BlockLength5) + 10
        Mid(m_ProfileString5, IStart, 4) = (Value * 10).ToString("0000")
    End Sub

#End Region

#Region "CNS"

    ''' <summary>
    ''' CNS in tenths as four digits at characters 14 to 17 of track 5.
    ''' </summary>
    Public Sub SetCNS(ByVal Index As Integer, ByVal Value As Single)

        If m_ProfileString5 = "" Then
            CreateEmptyProfile(5)
        End If

        m_ProfilePoints5 = Len(m_ProfileString5) / m_BlockLength5
        If Index >= m_ProfilePoints5 Then
            Index = m_ProfilePoints5 - 1
        End If

        If Index < 0 Then
            Index = 0
        End If
        Dim IStart As Long = (Index * m_BlockLength5) + 14
        Mid(m_ProfileString5, IStart, 4) = (Value * 10).ToString("0000")
    End Sub

#End Region

#Region "Setpoint"

    ''' <summary>
    ''' Setpoint in tenths as two digits at characters 18 to 19, so 1.3 gives "13".
    ''' </summary>
    Public Sub SetSetpoint(ByVal Index As Integer, ByVal Value As Single)

        If m_ProfileString5 = "" Then
            CreateEmptyProfile(5)
        End If

        m_ProfilePoints5 = Len(m_ProfileString5) / m_BlockLength5
        If Index >= m_ProfilePoints5 Then
            Index = m_ProfilePoints5 - 1
        End If

        If Index < 0 Then
            Index = 0
        End If
        Dim IStart As Long = (Index * m_BlockLength5) + 18
        Mid(m_ProfileString5, IStart, 2) = (Value * 10).ToString("00")
    End Sub

#End Region

#End Region

#Region "Get Profile String"

    ''' <summary>
    ''' Thin wrapper over the default property, so unknown IDs give an empty string.
    ''' </summary>
    Public Function GetProfileString(ByVal ProfileID As Integer) As String

        Return Me.ProfileString(ProfileID)

    End Function
    ''' <summary>
    ''' Returns the tail of a track from sample FromIndex onwards; FromIndex 2 on track 4 starts at
    ''' character 18. The bound is the cached count from ProfilePoints rather than a recount, so it
    ''' must be current. A FromIndex equal to the count returns an empty string.
    ''' </summary>
    Public Function GetProfileString(ByVal ProfileID As Integer, ByVal FromIndex As Integer) As String

        Dim MaxIndex As Integer = ProfilePoints(ProfileID)

        If FromIndex > MaxIndex Then
            FromIndex = MaxIndex
        End If
        If FromIndex < 0 Then
            FromIndex = 0
        End If

        Return ProfileString(ProfileID).Substring(BlockLength(ProfileID) * FromIndex)
    End Function
    ''' <summary>
    ''' Returns samples from FromIndex up to but not including ToIndex, so FromIndex 2 and ToIndex 5
    ''' on track 4 give Substring(18, 27), which is three blocks. Both ends are clamped to 0 through
    ''' the count, but a ToIndex below FromIndex gives a negative length, which Substring rejects.
    ''' </summary>
    Public Function GetProfileString(ByVal ProfileID As Integer, ByVal FromIndex As Integer, ByVal ToIndex As Integer) As String
        Dim MaxIndex As Integer = ProfilePoints(ProfileID)

        If FromIndex > MaxIndex Then
            FromIndex = MaxIndex
        End If
        If FromIndex < 0 Then
            FromIndex = 0
        End If

        If ToIndex > MaxIndex Then
            ToIndex = MaxIndex
        End If
        If ToIndex < 0 Then
            ToIndex = 0
        End If

        Return ProfileString(ProfileID).Substring(BlockLength(ProfileID) * FromIndex, ((ToIndex - FromIndex) * BlockLength(ProfileID)))
    End Function

#End Region

#Region "Create Empty Profile"

    ''' <summary>
    ''' Appends as many zero blocks to the chosen track as the cached m_ProfilePoints1 holds, so a
    ''' new track lines up with track 1's last counted length, then recounts every track. The
    ''' setters call this when their track is empty. Track 2 is built through Append2(), so tank 0
    ''' is recorded in m_TankIDs.
    ''' </summary>
    Public Sub CreateEmptyProfile(ByVal ProfileID As Integer)
        Dim i As Integer
        Select Case ProfileID
            Case 1
                For i = 1 To m_ProfilePoints1
                    Append1()
                Next
            Case 2
                For i = 1 To m_ProfilePoints1
                    Append2()
                Next
            Case 3
                For i = 1 To m_ProfilePoints1
                    Append3()
                Next
            Case 4
                For i = 1 To m_ProfilePoints1
                    Append4()
                Next
            Case 5
                For i = 1 To m_ProfilePoints1
                    Append5()
                Next
        End Select
        CalcProfilePoints()
    End Sub
    ''' <summary>
    ''' Sizes track 1 from a dive time in minutes before building it; 60 minutes at a 5 s interval
    ''' give 720 zero blocks. m_Interval must be set and non-zero first.
    ''' </summary>
    Public Sub CreateEmptyProfile1(ByVal Divetime As Integer)
        m_ProfilePoints1 = (Divetime * 60) / m_Interval
        CreateEmptyProfile(1)
    End Sub

#End Region

#Region "Clipboard"

    ''' <summary>
    ''' Puts all tracks on the clipboard as one text: the marker, the interval and the five track
    ''' strings joined by ':'. That makes seven parts, the shape PasteFromClipboard and
    ''' ClipboardContains expect.
    ''' </summary>
    Public Sub CopyToClipboard()
        Dim tmp As String = "AlrevoProfile:" &
                             m_Interval & ":" &
                             m_ProfileString1 & ":" &
                             m_ProfileString2 & ":" &
                             m_ProfileString3 & ":" &
                             m_ProfileString4 & ":" &
                             m_ProfileString5
        Clipboard.SetText(tmp)

    End Sub
    ''' <summary>
    ''' Defaults to appending all five tracks.
    ''' </summary>
    Public Sub PasteFromClipboard()
        PasteFromClipboard(ePastePosition.Append, True, True, True, True, True)
    End Sub
    Public Sub PasteFromClipboard(ByVal Position As ePastePosition)
        PasteFromClipboard(Position, True, True, True, True, True)
    End Sub
    ''' <summary>
    ''' Accepts only text that starts with the marker and splits on ':' into exactly seven parts;
    ''' anything else leaves the builder unchanged. The pasted interval replaces the current one in
    ''' every mode by implicit conversion, and non-numeric text throws. Only the selected tracks
    ''' change, and CalcValues then refreshes counts and statistics.
    ''' </summary>
    Public Sub PasteFromClipboard(ByVal Position As ePastePosition, ByVal Profile1 As Boolean, ByVal Profile2 As Boolean, ByVal Profile3 As Boolean, ByVal Profile4 As Boolean, ByVal Profile5 As Boolean)
        Dim buffer As String = Clipboard.GetText
        If buffer.StartsWith("AlrevoProfile:") Then
            Dim Split As String() = buffer.Split(":".ToCharArray)
            If Split.Length = 7 Then
                m_Interval = Split(1)
                Select Case Position
                    Case ePastePosition.Append
                        ' Append and InsertBefore concatenate text directly, so a pasted track
                        ' keeps its own length and can end up with a different sample count from
                        ' the tracks not pasted.
                        If Profile1 Then m_ProfileString1 &= Split(2)
                        If Profile2 Then m_ProfileString2 &= Split(3)
                        If Profile3 Then m_ProfileString3 &= Split(4)
                        If Profile4 Then m_ProfileString4 &= Split(5)
                        If Profile5 Then m_ProfileString5 &= Split(6)
                    Case ePastePosition.InsertBefore
                        If Profile1 Then m_ProfileString1 = Split(2) & m_ProfileString1
                        If Profile2 Then m_ProfileString2 = Split(3) & m_ProfileString2
                        If Profile3 Then m_ProfileString3 = Split(4) & m_ProfileString3
                        If Profile4 Then m_ProfileString4 = Split(5) & m_ProfileString4
                        If Profile5 Then m_ProfileString5 = Split(6) & m_ProfileString5
                    Case ePastePosition.Overwrite
                        If Profile1 Then m_ProfileString1 = Split(2)
                        If Profile2 Then m_ProfileString2 = Split(3)
                        If Profile3 Then m_ProfileString3 = Split(4)
                        If Profile4 Then m_ProfileString4 = Split(5)
                        If Profile5 Then m_ProfileString5 = Split(6)
                End Select
                CalcValues()
            End If
        End If
    End Sub
    ''' <summary>
    ''' True if the clipboard text carries the marker and a non-empty part for that track. Unlike
    ''' the paste, it does not require exactly seven parts, and unknown IDs give False.
    ''' </summary>
    Public Function ClipboardContains(ByVal ProfileID As Integer) As Boolean
        Dim buffer As String = Clipboard.GetText
        If buffer.StartsWith("AlrevoProfile:") Then
            Dim Split As String() = buffer.Split(":".ToCharArray)
            Select Case ProfileID
                Case 1
                    If Split.Length >= 3 AndAlso Split(2) <> "" Then Return True
                Case 2
                    If Split.Length >= 4 AndAlso Split(3) <> "" Then Return True
                Case 3
                    If Split.Length >= 5 AndAlso Split(4) <> "" Then Return True
                Case 4
                    If Split.Length >= 6 AndAlso Split(5) <> "" Then Return True
                Case 5
                    If Split.Length >= 7 AndAlso Split(6) <> "" Then Return True
            End Select
        End If
        Return False
    End Function

#End Region

#Region "Calculate Profile Interval"

    ''' <summary>
    ''' Derives an interval in seconds from this builder's track 1 and a dive time in minutes.
    ''' </summary>
    Public Function CalculateInterval(ByVal Divetime As Integer) As Integer
        Return CalculateInterval(m_ProfileString1, Divetime)
    End Function
    ''' <summary>
    ''' Treats every 12 characters as one sample, the track-1 block width, and returns the whole
    ''' seconds per sample, rounded up. For example, 8640 characters are 720 samples: 60 minutes
    ''' give 3600 / 720 = 5, while 61 minutes give 5.08, returned as 6. An empty string returns 0.
    ''' </summary>
    Public Shared Function CalculateInterval(ByVal Profilestring1 As String, ByVal Divetime As Integer) As Integer
        Dim Points As Double
        Dim Calculation As Double

        If Profilestring1.Length = 0 Then
            Return 0
        End If

        Points = Profilestring1.Length / 12
        Calculation = (Divetime * 60) / Points
        Return CInt(Math.Ceiling(Calculation))
    End Function

#End Region

End Class
End Namespace
