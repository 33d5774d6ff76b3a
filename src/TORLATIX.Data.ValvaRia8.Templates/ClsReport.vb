' Holds the settings of one report as independent properties: a name, paper size and orientation
' flags, section, main and node identifiers with their counters, the content area's top-left
' corner and size, a type code and a few further values. The properties that have a backing field
' store what they are given and hand it back unchanged, with no range or format checks, so callers
' must validate values themselves. None of them reads or changes another, so they can be set in
' any order. Fields start at their .NET defaults: strings are Nothing, numbers 0 and both flags
' False.
Imports System.Windows.Forms

Public Class ClsReport
#Region "DECLARES"
    ''' <summary>
    ''' Report name as set through RptName; no format or length is enforced.
    ''' </summary>
    Private m_sName As String
    ''' <summary>
    ''' Read through RptSizeA4; a new instance starts False, and nothing here maps False to any
    ''' other paper size.
    ''' </summary>
    Private m_bSizeA4 As Boolean
    ''' <summary>
    ''' Orientation flag behind RptPortrait; it starts False, so a new report reads as not portrait
    ''' until it is set.
    ''' </summary>
    Private m_bPaperPortrait As Boolean

    ''' <summary>
    ''' Section values: the identifiers are strings and the two counters are Long (64-bit), and
    ''' nothing here keeps a counter in step with its identifier.
    ''' </summary>
    Private m_sSecID As String
    Private m_lSecCounter As Long
    Private m_sSecInspID As String
    Private m_sSecObsID As String
    Private m_lSecObsCounter As Long

    ''' <summary>
    ''' Main identifiers are kept apart from the section ones; no property copies one into the
    ''' other.
    ''' </summary>
    Private m_sMainSatID As String
    Private m_sMainSecInspID As String

    ''' <summary>
    ''' Node identifiers and name, all strings that stay Nothing until their properties are set.
    ''' </summary>
    Private m_sNodeID As String
    Private m_sNodeInspID As String
    Private m_sNodeObsID As String
    Private m_sNodeCoverID As String
    Private m_sNodeEntryID As String
    Private m_sNodeName As String

    ''' <summary>
    ''' Content area geometry as 64-bit integers with no unit conversion; since the setters accept
    ''' any value, width or height may be zero or negative.
    ''' </summary>
    Private m_lLeftTopX As Long
    Private m_lLeftTopY As Long
    Private m_lContentWidth As Long
    Private m_lContentHeight As Long

    ''' <summary>
    ''' Type code exposed as RptType; this class gives its values no meaning.
    ''' </summary>
    Private m_lType As Long

    ''' <summary>
    ''' Further values stored as given, exposed by RptInspName, RptObsStartPos and RptHouseCon.
    ''' </summary>
    Private m_sInspName As String
    Private m_lObsStartPos As Long
    Private m_lHouseCon As Long

    Private m_hHeader As Header

    Private Structure Header
        Private iNoOfRow As Integer
        Private iNoOfCol As Integer
        Private iNoOfSubRow As Integer
        Private iNoOfSubCol As Integer
    End Structure
   
#End Region
#Region "PROPERTIES"
    ''' <summary>
    ''' Like the other getters here, this one assigns to the property name, which Visual Basic
    ''' returns as the result when the Get block ends.
    ''' </summary>
    Public Property RptContentHeight() As Long
        Get
            RptContentHeight = m_lContentHeight
        End Get
        Set(ByVal Value As Long)
            m_lContentHeight = Value
        End Set
    End Property

    Public Property RptContentWidth() As Long
        Get
            RptContentWidth = m_lContentWidth
        End Get
        Set(ByVal Value As Long)
            m_lContentWidth = Value
        End Set
    End Property

    Public Property RptHeader1NoOfRow() As Integer
        Get

        End Get
        Set(ByVal Value As Integer)

        End Set
    End Property
    Public Property RptInspName() As String
        Get
            RptInspName = m_sInspName
        End Get
        Set(ByVal Value As String)
            m_sInspName = Value
        End Set
    End Property

    ''' <summary>
    ''' The X and Y of the top-left corner are separate fields, so setting one never moves the
    ''' other.
    ''' </summary>
    Public Property RptLeftTopX() As Long
        Get
            RptLeftTopX = m_lLeftTopX
        End Get
        Set(ByVal Value As Long)
            m_lLeftTopX = Value
        End Set
    End Property

    Public Property RptLeftTopY() As Long
        Get
            RptLeftTopY = m_lLeftTopY
        End Get
        Set(ByVal Value As Long)
            m_lLeftTopY = Value
        End Set
    End Property

    Public Property RptName() As String
        Get
            RptName = m_sName
        End Get
        Set(ByVal Value As String)
            m_sName = Value
        End Set
    End Property

    ''' <summary>
    ''' Each node identifier is its own string; setting RptNodeID does not change RptNodeName or the
    ''' other node IDs.
    ''' </summary>
    Public Property RptNodeID() As String
        Get
            RptNodeID = m_sNodeID
        End Get
        Set(ByVal Value As String)
            m_sNodeID = Value
        End Set
    End Property

    Public Property RptNodeInspID() As String
        Get
            RptNodeInspID = m_sNodeInspID
        End Get
        Set(ByVal Value As String)
            m_sNodeInspID = Value
        End Set
    End Property

    Public Property RptNodeName() As String
        Get
            RptNodeName = m_sNodeName
        End Get
        Set(ByVal Value As String)
            m_sNodeName = Value
        End Set
    End Property

    Public Property RptNodeObsID() As String
        Get
            RptNodeObsID = m_sNodeObsID
        End Get
        Set(ByVal Value As String)
            m_sNodeObsID = Value
        End Set
    End Property

    Public Property RptNodeCoverID() As String
        Get
            RptNodeCoverID = m_sNodeCoverID
        End Get
        Set(ByVal Value As String)
            m_sNodeCoverID = Value
        End Set
    End Property

    Public Property RptNodeEntryID() As String
        Get
            RptNodeEntryID = m_sNodeEntryID
        End Get
        Set(ByVal Value As String)
            m_sNodeEntryID = Value
        End Set
    End Property

    Public Property RptObsStartPos() As Long
        Get
            RptObsStartPos = m_lObsStartPos
        End Get
        Set(ByVal Value As Long)
            m_lObsStartPos = Value
        End Set
    End Property

    Public Property RptHouseCon() As Long
        Get
            RptHouseCon = m_lHouseCon
        End Get
        Set(ByVal Value As Long)
            m_lHouseCon = Value
        End Set
    End Property

    ''' <summary>
    ''' Orientation and paper size are separate flags, and this class never derives one from the
    ''' other.
    ''' </summary>
    Public Property RptPortrait() As Boolean
        Get
            RptPortrait = m_bPaperPortrait
        End Get
        Set(ByVal Value As Boolean)
            m_bPaperPortrait = Value
        End Set
    End Property

    Public Property RptMainSatID() As String
        Get
            RptMainSatID = m_sMainSatID
        End Get
        Set(ByVal Value As String)
            m_sMainSatID = Value
        End Set
    End Property

    Public Property RptMainSecInspID() As String
        Get
            RptMainSecInspID = m_sMainSecInspID
        End Get
        Set(ByVal Value As String)
            m_sMainSecInspID = Value
        End Set
    End Property

    Public Property RptSecID() As String
        Get
            RptSecID = m_sSecID
        End Get
        Set(ByVal Value As String)
            m_sSecID = Value
        End Set
    End Property

    ''' <summary>
    ''' The counter is not incremented here; it only changes when a caller sets it.
    ''' </summary>
    Public Property RptSecCounter() As Long
        Get
            RptSecCounter = m_lSecCounter
        End Get
        Set(ByVal Value As Long)
            m_lSecCounter = Value
        End Set
    End Property

    Public Property RptSecInspID() As String
        Get
            RptSecInspID = m_sSecInspID
        End Get
        Set(ByVal Value As String)
            m_sSecInspID = Value
        End Set
    End Property

    Public Property RptSecObsID() As String
        Get
            RptSecObsID = m_sSecObsID
        End Get
        Set(ByVal Value As String)
            m_sSecObsID = Value
        End Set
    End Property

    Public Property RptSecObsCounter() As Long
        Get
            RptSecObsCounter = m_lSecObsCounter
        End Get
        Set(ByVal Value As Long)
            m_lSecObsCounter = Value
        End Set
    End Property

    Public Property RptSizeA4() As Boolean
        Get
            RptSizeA4 = m_bSizeA4
        End Get
        Set(ByVal Value As Boolean)
            m_bSizeA4 = Value
        End Set
    End Property

    ''' <summary>
    ''' Any Long is accepted, including negatives.
    ''' </summary>
    Public Property RptType() As Long
        Get
            RptType = m_lType
        End Get
        Set(ByVal Value As Long)
            m_lType = Value
        End Set
    End Property
#End Region
End Class
