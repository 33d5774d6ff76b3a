Imports System.Text.RegularExpressions

''' <summary>
''' One static field entry of a template, either parsed from the template text or built from a
''' name and a position. ToString returns the field's raw text, not its name.
''' </summary>
Public Class TemplateStaticField
    'Property: the name of a static field
    Private m_strFieldName As String

    'Property: the Report Header text value
    Private m_strHeader As String

    'Property: the RPTHeader value to be displayed in reports (formatted value of strHeader)
    Private m_strRPTHeader As String

    'Property: the Tooltip value to be displayed in reports
    Private m_strToolTip As String

    'Property: boolean flag indicating if input is required
    Private m_blnInputRequired As Boolean

    'Property: boolean flag indicating if value transfer is possible
    Private m_blnValueTransfer As Boolean

    'Property: enumeration constant determining the text In/Out alignment
    'Valid values: PosLeft, PosCenter, PosRight
    Private m_enuAlignment As g_Alignment

    'Property: value determining the number of characters available for the field
    'in the DB
    Private m_intMaxLength As g_DataType

    'Property: enumeration constant determing the type of valid data to be entered into
    'the field. If data is entered into the field providing a wrong type listed below,
    'database core functions will invalidate the entry and returning an erroe message.
    Private m_enuDataType As g_DataType

    ''' <summary>
    ''' Items and ValueListItem return this same instance, so a change made through either is
    ''' seen by both. The ValueListItem setter replaces the instance.
    ''' </summary>
    Private m_colItems As New Collection

    'Property: a boolean flag indicating if this field has an associated list
    Private m_HasAssoziatedList As Boolean

    Dim strTextValue As String  'String value representing a static field in the template
    Dim bolModified As Boolean  'Flag used to detect if a static field has been modified
    Private oFieldPos As TemplateStaticFieldPosition
    Private oFirstItemPos As TemplateStaticFieldPosition
    Private oLastItemPos As TemplateStaticFieldPosition
    Dim intNextElementStartIndex As Integer 'String index flagging the start of the next element

    'Construktor(s)
    Sub New()
        ' Every constructor sets InputRequired to True. ValueTransfer starts False, Alignment
        ' starts at PosLeft and DataType at Text.
        InputRequired = True
    End Sub

    Sub New(ByVal strName As String, ByVal intPos As Integer)
        InputRequired = True
        m_strFieldName = strName
        oFieldPos = New TemplateStaticFieldPosition("[Field " & strName & "]", intPos)
    End Sub


    ''' <summary>
    ''' Parses one field from strText, starting at oMatch.Index and ending at the next match of
    ''' the same pattern. The slice is expected to begin with "[Field name]", with each setting
    ''' as Name=value on its own line.
    ''' </summary>
    Sub New(ByVal oMatch As Match, ByVal strText As String)
        Dim intElementPos As Integer
        Dim intVarLen, intValueStartPos, intPos As Integer

        Dim strValueString As String = ""

        intPos = oMatch.Index

        Dim oHeaderExpression, oStatBitsExpression, oToolTipExpression, oListItemExpression As Regex
        oStatBitsExpression = New Regex("StatBits")
        oHeaderExpression = New Regex("Header")
        oToolTipExpression = New Regex("ToolTip", RegexOptions.IgnoreCase)
        oListItemExpression = New Regex("ListItem")


        InputRequired = True

        ' NextMatch never returns Nothing. After the last match it returns an empty match with
        ' Index 0, which the Index > 0 test catches, and this field's slice then ends at the
        ' next section header, or at the end of the text.
        If (Not oMatch.NextMatch Is Nothing) AndAlso (oMatch.NextMatch.Index > 0) Then
            Me.intNextElementStartIndex = oMatch.NextMatch.Index
        Else
            'Might as well be the last statfield in the template
            Me.intNextElementStartIndex = strText.IndexOf(vbLf & "[", intPos) + 1
            If Me.intNextElementStartIndex = 0 Then Me.intNextElementStartIndex = strText.Length
        End If

        ' The trimmed slice becomes the text that ToString returns. The untrimmed copy below
        ' keeps its offsets relative to intPos.
        strTextValue = strText.Substring(intPos, intNextElementStartIndex - intPos).Trim
        If (intPos > -1) AndAlso (intPos < strText.Length) _
            AndAlso Me.intNextElementStartIndex <= strText.Length Then
            strValueString = strText.Substring(intPos, intNextElementStartIndex - intPos)
            If strValueString <> "" Then
                intValueStartPos = 7
                ' InStr is 1-based, so subtracting 8 gives the length of the name after the
                ' seven-character "[Field " prefix. Example: in "[Field Depth]" the "]" is at
                ' InStr 13, and 13 - 8 = 5 reads "Depth".
                intVarLen = InStr(strValueString, "]") - 8
                intElementPos = intPos
                m_strFieldName = _
                    strValueString.Substring(intValueStartPos, intVarLen)
                oFieldPos = New TemplateStaticFieldPosition("Field", intElementPos)

                ' Determine the Header section
                'Make sure we have a Header match before extracting the bits
                If oHeaderExpression.Matches(strValueString).Count = 1 Then
                    'Since there is a Header statement,
                    'parse out the Header text
                    intValueStartPos = oHeaderExpression.Match(strValueString).Index + Len("Header=")
                    'Extract String Value
                    intVarLen = Me.GetElementValueLength(intValueStartPos, strValueString)
                    ' This runs only when "Header" occurs exactly once in the slice. With no
                    ' match or several matches, Header stays Nothing. The value starts right
                    ' after "Header=" and runs to the line break.
                    intElementPos = intPos + oHeaderExpression.Match(strValueString).Index

                    ' Assign Header value
                    m_strHeader = strValueString.Substring(intValueStartPos, intVarLen)

                End If

                ' Determine the ToolTip section

                'Make sure we have a ToolTip match before extracting the bits 
                If oToolTipExpression.Matches(strValueString).Count = 1 Then
                    'Since there is a ToolTip statement,
                    'parse out the ToolTip text
                    intValueStartPos = oToolTipExpression.Match(strValueString).Index + Len("ToolTip=")
                    'Extract String Value
                    intVarLen = Me.GetElementValueLength(intValueStartPos, strValueString)
                    ' This runs only when "ToolTip" occurs exactly once, in any case.
                    intElementPos = intPos + oToolTipExpression.Match(strValueString).Index

                    'Assign ToolTip value
                    m_strToolTip = strValueString.Substring(intValueStartPos, intVarLen)

                End If

                ' Determine the ListItem and ListItemText values

                If oListItemExpression.Matches(strValueString).Count > 0 Then
                    For Each oItem As Match In oListItemExpression.Matches(strValueString)
                        intValueStartPos = oItem.Index + Len("ListItem=")
                        'Extract String Value
                        intVarLen = Me.GetElementValueLength(intValueStartPos, strValueString)
                        intElementPos = intPos + oItem.Index
                        Dim strListItemValue As String = strValueString.Substring(intValueStartPos, intVarLen)

                        Dim strKey As String
                        Dim strValue As String
                        ' The text before the first "|" is the key and everything after it is
                        ' the value, so "A|Alpha|X" gives key "A" and value "Alpha|X". Without
                        ' a "|" the key is Nothing and the whole text becomes the value.
                        If InStr(1, strListItemValue, "|") > 0 Then
                            strKey = Left(strListItemValue, InStr(1, strListItemValue, "|") - 1)
                            strValue = _
                            Right(strListItemValue, Len(strListItemValue) - InStr(strListItemValue, "|"))
                        Else
                            strKey = Nothing
                            strValue = strListItemValue
                        End If

                        Dim oListItem As New AnItem(strKey, strValue)
                        Me.AddListItem(oListItem)
                        If Me.oFirstItemPos Is Nothing Then
                            Me.oFirstItemPos = New TemplateStaticFieldPosition("ListItem", intElementPos)
                        End If
                    Next
                End If

                ' Update the last Item position, if found
                If oListItemExpression.Matches(strValueString).Count > 1 Then
                    ' Set only when there are two or more ListItems. With one item,
                    ' LastItemPos reports 0. Positions are offsets into the whole text, not
                    ' into the slice.
                    intElementPos = intPos + oListItemExpression.Matches(strValueString)(oListItemExpression.Matches(strValueString).Count - 1).Index
                    Me.oLastItemPos = New TemplateStaticFieldPosition("ListItem", intElementPos)
                End If

            End If
        End If

    End Sub

    'Helpfunction used to mark the only the elemetvalue , excluding potential whitespaces as well
    Private Function GetElementValueLength(ByVal intElementValuePos As Integer, _
    ByVal strMatch As String) As Integer
        Dim strTempValue As String = ""

        Dim strTest As String

        ' A start past the end of the string throws. A start equal to the length gives an
        ' empty rest and a length of 0.
        strTest = strMatch.Substring(intElementValuePos, strMatch.Length - intElementValuePos)

        ' Only CR and LF end the value, so spaces and tabs before the line break are counted.
        ' Example: "Header=Depth  " read from 7 gives 7.
        For Each c As Char In strTest
            If c.ToString.Equals(vbCr) Then
                Exit For
            ElseIf c.ToString.Equals(vbLf) Then
                Exit For
            Else
                strTempValue += c.ToString
            End If
        Next

        Return strTempValue.Length
    End Function

    'Property: the name of a static field

    Public Property FieldName() As String
        Get
            Return m_strFieldName
        End Get
        Set(ByVal Value As String)
            m_strFieldName = Value
        End Set
    End Property

    'Property: the Report Header text value

    Public Property Header() As String
        Get
            Return m_strHeader
        End Get
        Set(ByVal Value As String)
            m_strHeader = Value
        End Set
    End Property

    'Property: the RPTHeader value to be displayed in reports (formatted value of strHeader)

    Public Property RPTHeader() As String
        Get
            Return m_strRPTHeader
        End Get
        Set(ByVal Value As String)
            m_strRPTHeader = Value
        End Set
    End Property

    'Property: the Tooltip value to be displayed in reports

    Public Property ToolTip() As String
        Get
            Return m_strToolTip
        End Get
        Set(ByVal Value As String)
            m_strToolTip = Value
        End Set
    End Property

    'Property: boolean flag indicating if input is required

    Public Property InputRequired() As Boolean
        Get
            Return m_blnInputRequired
        End Get
        Set(ByVal Value As Boolean)
            m_blnInputRequired = Value
        End Set
    End Property

    'Property: boolean flag indicating if value transfer is possible

    Public Property ValueTransfer() As Boolean
        Get
            Return m_blnValueTransfer
        End Get
        Set(ByVal Value As Boolean)
            m_blnValueTransfer = Value
        End Set
    End Property

    'Property: enumeration constant determinig the text In/Out alignment
    'Valid values: PosLeft, PosCenter, PosRight

    Public Enum g_Alignment
        PosLeft
        PosCenter
        PosRight
    End Enum

    Public Property Alignment() As g_Alignment
        Get
            Return m_enuAlignment
        End Get
        Set(ByVal Value As g_Alignment)
            m_enuAlignment = Value
        End Set
    End Property

    'Property: Integer value determining the number of characters available for the field
    'in the DB

    Public Property MaxLength() As Integer
        Get
            Return m_intMaxLength
        End Get
        Set(ByVal Value As Integer)
            m_intMaxLength = Value
        End Set
    End Property

    Public ReadOnly Property FirstItemPos() As Integer
        Get
            Dim intRes As Integer = 0
            If (Not Me.oFirstItemPos Is Nothing) AndAlso Me.oFirstItemPos.ElementPosition > 0 Then
                intRes = Me.oFirstItemPos.ElementPosition
            ElseIf Me.intNextElementStartIndex > 0 Then
                ' With no ListItem position above 0, this falls back to two characters before
                ' the next field's start, so a next field at 350 gives 348. A stored position
                ' of 0 is treated as absent.
                intRes = Me.intNextElementStartIndex - 2
            End If
            Return intRes
        End Get
    End Property

    Public ReadOnly Property LastItemPos() As Integer
        Get
            Dim intRes As Integer = 0
            If (Not Me.oLastItemPos Is Nothing) AndAlso Me.oLastItemPos.ElementPosition > 0 Then
                intRes = Me.oLastItemPos.ElementPosition
            End If
            Return intRes
        End Get
    End Property

    ''' <summary>
    ''' The start of the next field's match, or for the last field the start of the next section.
    ''' It is 0 for fields not built by parsing.
    ''' </summary>
    Public ReadOnly Property NextElementIndex() As Integer
        Get
            Return intNextElementStartIndex
        End Get
    End Property

    Public ReadOnly Property HasAssoziatedList() As Boolean
        Get
            Dim bolRes As Boolean = False

            If Not m_colItems Is Nothing AndAlso m_colItems.Count > 0 Then
                ' Collection indexes start at 1. Only the first item's key decides the result;
                ' later items are not checked.
                Dim oFirstElement As AnItem = CType(m_colItems.Item(1), AnItem)
                If Not oFirstElement Is Nothing Then
                    If Not oFirstElement.Key Is Nothing Then
                        bolRes = True
                    End If
                End If

            End If
            Return bolRes
        End Get
    End Property
    Public ReadOnly Property HasEmptyListItem() As Boolean
        Get
            Dim bolRes As Boolean = False

            ' True only when the collection exists and holds no items. A Nothing collection
            ' set through ValueListItem gives False.
            If Not m_colItems Is Nothing AndAlso m_colItems.Count = 0 Then
                bolRes = True
            End If
            Return bolRes
        End Get
    End Property

    'Property: enumeration constant determing the type of valid data to be entered into
    'the field. If data is entered into the field providing a wrong type listed below,
    'database core functions will invalidate the entry and returning an erroe message.

    Public Enum g_DataType
        Text = 0
        DateTime = 16
        FileName = 32
        NumericDecimal = 64
        NumericInteger = 128
        DateOnly = 256
        TimeOnly = 512
    End Enum

    Public Property DataType() As g_DataType
        Get
            Return m_enuDataType
        End Get
        Set(ByVal Value As g_DataType)
            m_enuDataType = Value
        End Set
    End Property


    'Property: a collection of AnItem

    Public ReadOnly Property Items() As Collection
        Get
            Return m_colItems
        End Get

    End Property

    Public Sub AddListItem(ByRef anItem As AnItem)
        Try

            ' An item whose Key is Nothing is added without a key. If the key is already
            ' present, Collection.Add throws and the Catch drops that item silently, so the
            ' first item with a given key is the one kept.
            If anItem.Key = Nothing Then
                m_colItems.Add(anItem)
            Else
                m_colItems.Add(anItem, anItem.Key)
            End If

        Catch ex As Exception
        End Try

    End Sub

    Public Sub AddNewItem(ByVal strItem As String)
        Try
            ' Appends to the text that ToString returns. For fields built by the first two
            ' constructors that text is Nothing, so Insert throws and the Catch leaves the
            ' text unchanged.
            strTextValue = strTextValue.Insert(strTextValue.Length, strItem)
            bolModified = False ' Programm operation
        Catch ex As Exception
        End Try
    End Sub

    Public Property Modified() As Boolean
        Get
            Return bolModified
        End Get
        Set(ByVal NewValue As Boolean)
            ' Only True is stored and False is ignored, so only AddNewItem clears the flag.
            If NewValue Then
                bolModified = NewValue
            End If
        End Set
    End Property

    Public Property ValueListItem() As Collection

        Get
            Return m_colItems
        End Get
        Set(ByVal Value As Collection)
            m_colItems = Value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return strTextValue
    End Function


End Class

Public Class TemplateStaticFieldPosition
    Dim strElementName As String
    Dim intElementPosition As Integer

    Sub New(ByVal strName As String, ByVal intFieldPos As Integer)
        Me.strElementName = strName
        Me.intElementPosition = intFieldPos
    End Sub

    Public ReadOnly Property ElementName() As String
        Get
            Return strElementName
        End Get
    End Property

    Public ReadOnly Property ElementPosition() As Integer
        Get
            Return intElementPosition
        End Get
    End Property

End Class
