' Serves as the common base for dive computer downloaders. It stores the shared settings: the port
' name, optional logging to a file, writing raw data to a binary output file, and reading from a
' binary input file. Downloaded dives are collected in one list exposed through IDownloader. The
' DivesDownloaded count is derived from that list. The attributes control designer grids and XML
' serialization, so the dive list and SkipComputerInfo stay out of persisted XML.
Namespace Download

    <Serializable()> Public MustInherit Class DownloadBase
        Implements IDownloader


        ''' <summary>
        ''' Protected so only derived classes can construct it; the field initializers still run, so
        ''' m_DiveList starts as an empty list.
        ''' </summary>
        Protected Sub New()

        End Sub


        Protected m_PortName As String
        Protected m_WriteToLogfile As Boolean
        Protected m_Logfile As String
        Protected m_WriteToBinary As Boolean
        Protected m_BinaryOutputfile As String
        Protected m_ReadFromBinary As Boolean
        Protected m_BinaryInputfile As String
        ''' <summary>
        ''' Created once per instance and handed out by reference through DiveList, so dives added
        ''' anywhere end up in this same list.
        ''' </summary>
        Protected m_DiveList As New List(Of Alrevo.Logbook.Dive)

        ' New generic settings
        Protected m_SkipComputerInfo As Boolean

        ''' <summary>
        ''' Each derived class must supply the name reported through IDownloader.
        ''' </summary>
        MustOverride ReadOnly Property DiveComputerName As String Implements IDownloader.DiveComputerName

        ''' <summary>
        ''' Browsable(False) hides this property from designer property grids.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> Public Property PortName() As String
            Get
                Return (m_PortName)
            End Get
            Set(value As String)
                m_PortName = value
            End Set
        End Property
        ''' <summary>
        ''' DefaultValue(False) matches the Boolean field's own default.
        ''' </summary>
        <System.ComponentModel.DefaultValue(False)> Public Property WriteToLogfile() As Boolean
            Get
                Return (m_WriteToLogfile)
            End Get
            Set(value As Boolean)
                m_WriteToLogfile = value
            End Set
        End Property
        Public Property Logfile() As String
            Get
                Return (m_Logfile)
            End Get
            Set(value As String)
                m_Logfile = value
            End Set
        End Property
        <System.ComponentModel.DefaultValue(False)> Public Property WriteToBinary() As Boolean
            Get
                Return (m_WriteToBinary)
            End Get
            Set(value As Boolean)
                m_WriteToBinary = value
            End Set
        End Property
        Public Property BinaryOutputfile() As String
            Get
                Return (m_BinaryOutputfile)
            End Get
            Set(value As String)
                m_BinaryOutputfile = value
            End Set
        End Property
        <System.ComponentModel.DefaultValue(False)> Public Property ReadFromBinary() As Boolean
            Get
                Return (m_ReadFromBinary)
            End Get
            Set(value As Boolean)
                m_ReadFromBinary = value
            End Set
        End Property
        Public Property BinaryInputfile() As String
            Get
                Return (m_BinaryInputfile)
            End Get
            Set(value As String)
                m_BinaryInputfile = value
            End Set
        End Property
        ''' <summary>
        ''' The list is excluded from XML serialization, so persisted settings never carry
        ''' downloaded dives; it is read-only, but its contents can still be changed.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()> _
        <System.ComponentModel.Browsable(False)> Public ReadOnly Property DiveList() As List(Of Alrevo.Logbook.Dive) Implements IDownloader.DiveList
            Get
                Return (m_DiveList)
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> Public ReadOnly Property DivesDownloaded() As Integer Implements IDownloader.DivesDownloaded
            Get
                ' Returns 0 rather than throwing if the field holds Nothing.
                If IsNothing(m_DiveList) Then Return (0)
                Return (m_DiveList.Count)
            End Get
        End Property


        ' Skips the computer info (like serial number, downloaded profiles etc.)
        <System.Xml.Serialization.XmlIgnore()>
        <System.ComponentModel.Browsable(False)> Public ReadOnly Property SkipComputerInfo() As Boolean Implements IDownloader.SkipComputerInfo
            Get
                ' There is no setter, so only derived classes can change this, through the
                ' protected field; it defaults to False.
                Return (m_SkipComputerInfo)
            End Get
        End Property

    End Class

End Namespace
