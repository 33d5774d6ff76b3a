' Describes one report item: caption and value text with separate font, size, colour and attribute
' settings, a data field with a derived table name, and layout numbers taken from the item name.
' The caption and the value each have a 4-bit attribute mask (centre 1, right 2, bold 4, italic
' 8), which the alignment, bold and italic properties read and flip through private indexed
' properties keyed 0 for caption and 1 for value. FontCaption, FontValue, DataField and
' RptItemName parse their input and overwrite the values derived from it, so setting those values
' afterwards is what sticks.
Imports System.Windows.Forms

Public Class RPTItem
#Region "DECLARES"
    ''' <summary>
    ''' Attribute bits; with all four set the mask is 15, the cap that SetFontAttributes applies.
    ''' </summary>
    Private Const c_lFontBitCenter As Long = 1
    Private Const c_lFontBitRight As Long = 2
    Private Const c_lFontBitBold As Long = 4
    Private Const c_lFontBitItalic As Long = 8
    ''' <summary>
    ''' Selectors for the indexed properties: 0 picks the caption fields and 1 the value fields.
    ''' </summary>
    Private Const c_lTypeCaption As Long = 0
    Private Const c_lTypeValue As Long = 1

    Private m_sCaption As String
    Private m_sDataField As String
    Private m_sDataTable As String
    Private m_sFontCaption As String
    Private m_sFontValue As String
    Private m_lFontAttrCaption As Long
    Private m_lFontAttrValue As Long
    Private m_lFontColorCaption As Long
    Private m_lFontColorValue As Long
    Private m_lFontSizeCaption As Long
    Private m_lFontSizeValue As Long
    Private m_sLogoFileName As String
    Private m_lLogoPositionRight As Long
    Private m_lPageNumber As Long
    Private m_lTabIndex As Long
    Private m_sControlType As String
    Private m_lControlIndex As Long
    Private m_sRptItemName As String
    ''' <summary>
    ''' Initialised so a new item reports CTType 0, an empty FreeText and Width 0; the other fields
    ''' keep .NET defaults.
    ''' </summary>
    Private m_lCType As Long = 0
    Private m_sFreetext As String = ""
    Private m_sngWidth As Single = 0
    Private m_bVisible As Boolean
#End Region
#Region "PROPERTIES"
    Public Property AlignmentCaption() As HorizontalAlignment
        Get
            ' Me(0) goes through the default Alignment property with the caption selector.
            AlignmentCaption = Me(0)
        End Get
        Set(ByVal Value As HorizontalAlignment)
        End Set
    End Property

    Default Friend Property Alignment(ByVal lType As Long) As HorizontalAlignment
        Get
            ' Centre is tested before right, so a mask holding both bits, such as 3, reads as
            ' Center; any other lType leaves the result at its default, HorizontalAlignment.Left.
            Select Case lType
                Case c_lTypeCaption
                    If (m_lFontAttrCaption And c_lFontBitCenter) = c_lFontBitCenter Then
                        Alignment = HorizontalAlignment.Center
                    ElseIf (m_lFontAttrCaption And c_lFontBitRight) = c_lFontBitRight Then
                        Alignment = HorizontalAlignment.Right
                    Else
                        Alignment = HorizontalAlignment.Left
                    End If
                Case c_lTypeValue
                    If (m_lFontAttrValue And c_lFontBitCenter) = c_lFontBitCenter Then
                        Alignment = HorizontalAlignment.Center
                    ElseIf (m_lFontAttrValue And c_lFontBitRight) = c_lFontBitRight Then
                        Alignment = HorizontalAlignment.Right
                    Else
                        Alignment = HorizontalAlignment.Left
                    End If
            End Select

        End Get
        Set(ByVal value As HorizontalAlignment)
            ' Returning early when nothing changes keeps the Xor steps below from toggling a bit
            ' that is already correct.
            If value = Alignment(lType) Then Exit Property
            ' Xor clears the right bit here because the getter has just shown it is set. Centre
            ' clears both bits, since the right bit may also be set. Left has no bit, so nothing
            ' is cleared for it.
            Select Case Alignment(lType)
                Case HorizontalAlignment.Center
                    Select Case lType
                        Case c_lTypeCaption
                            m_lFontAttrCaption = m_lFontAttrCaption And Not (c_lFontBitCenter Or c_lFontBitRight)
                        Case c_lTypeValue
                            m_lFontAttrValue = m_lFontAttrValue And Not (c_lFontBitCenter Or c_lFontBitRight)
                    End Select
                Case HorizontalAlignment.Right
                    Select Case lType
                        Case c_lTypeCaption
                            m_lFontAttrCaption = m_lFontAttrCaption Xor c_lFontBitRight
                        Case c_lTypeValue
                            m_lFontAttrValue = m_lFontAttrValue Xor c_lFontBitRight
                    End Select
            End Select

            ' After the clearing step above, the bit for the new alignment is known to be clear,
            ' so Xor sets it and other bits survive; for example caption mask 5 (centre and bold)
            ' set to Right becomes 5 And Not 3 = 4, then 4 Xor 2 = 6.
            Select Case value
                Case HorizontalAlignment.Center
                    Select Case lType
                        Case c_lTypeCaption
                            m_lFontAttrCaption = m_lFontAttrCaption Xor c_lFontBitCenter
                        Case c_lTypeValue
                            m_lFontAttrValue = m_lFontAttrValue Xor c_lFontBitCenter
                    End Select
                Case HorizontalAlignment.Right
                    Select Case lType
                        Case c_lTypeCaption
                            m_lFontAttrCaption = m_lFontAttrCaption Xor c_lFontBitRight
                        Case c_lTypeValue
                            m_lFontAttrValue = m_lFontAttrValue Xor c_lFontBitRight
                    End Select
            End Select
        End Set
    End Property
    Public Property AlignmentValue() As HorizontalAlignment
        Get
            AlignmentValue = Me(1)
        End Get
        Set(ByVal Value As HorizontalAlignment)
        End Set
    End Property

    Public Property Caption() As String
        Get
            ' An unset caption is replaced by an empty string and stored, so this getter never
            ' returns Nothing.
            If m_sCaption Is Nothing Then m_sCaption = ""
            Return m_sCaption
        End Get
        Set(ByVal value As String)
            m_sCaption = value
        End Set
    End Property
    Public Property ControlIndex() As Long
        Get
            ControlIndex = m_lControlIndex
        End Get
        Set(ByVal Value As Long)
            m_lControlIndex = Value
        End Set
    End Property
    Public Property ControlType() As String
        Get
            ControlType = m_sControlType
        End Get
        Set(ByVal Value As String)
            m_sControlType = Value
        End Set
    End Property
    
    Public Property CTType() As Long
        Get
            CTType = m_lCType
        End Get
        Set(ByVal Value As Long)
            m_lCType = Value
        End Set
    End Property
    Public Property DataField() As String
        Get
            DataField = m_sDataField
        End Get
        Set(ByVal Value As String)
            m_sDataField = Value
            ' Also overwrites DataTable, so set DataTable after DataField when a different table
            ' name is wanted.
            SetTableName(Value)
        End Set
    End Property
    Public Property DataTable() As String
        Get
            DataTable = m_sDataTable
        End Get
        Set(ByVal Value As String)
            m_sDataTable = Value
        End Set
    End Property
    Public Property FontCaption() As String
        Get
            FontCaption = m_sFontCaption
        End Get
        Set(ByVal Value As String)
            m_sFontCaption = Value
            ' Parsing overwrites the caption mask, size and colour, replacing any earlier bold,
            ' italic, alignment, FontSizeCaption or FontColorCaption settings.
            SetFontAttributes(Value, c_lTypeCaption)
        End Set
    End Property
    Public Property FontValue() As String
        Get
            FontValue = m_sFontValue
        End Get
        Set(ByVal Value As String)
            m_sFontValue = Value
            SetFontAttributes(Value, c_lTypeValue)
        End Set
    End Property
    Public Property FontColorCaption() As Long
        Get
            FontColorCaption = m_lFontColorCaption
        End Get
        Set(ByVal Value As Long)
            ' Zero or negative colours are ignored and the previous value is kept.
            If Value > 0 Then m_lFontColorCaption = Value
        End Set
    End Property
    Public Property FontColorValue() As Long
        Get
            FontColorValue = m_lFontColorValue
        End Get
        Set(ByVal Value As Long)
            If Value > 0 Then m_lFontColorValue = Value
        End Set
    End Property
    Public Property FontSizeCaption() As Long
        Get
            FontSizeCaption = m_lFontSizeCaption
        End Get
        Set(ByVal Value As Long)
            ' A size of zero or less leaves the current size in place.
            If Value > 0 Then m_lFontSizeCaption = Value
        End Set
    End Property
    Public Property FontSizeValue() As Long
        Get
            FontSizeValue = m_lFontSizeValue
        End Get
        Set(ByVal Value As Long)
            If Value > 0 Then m_lFontSizeValue = Value
        End Set
    End Property
    Public Property FreeText() As String
        Get
            FreeText = m_sFreetext
        End Get
        Set(ByVal Value As String)
            m_sFreetext = Value
        End Set
    End Property

    Private Property IsBold(ByVal lType As Long) As Boolean
        Get
            Select Case lType
                Case c_lTypeCaption
                    ' An lType other than 0 or 1 matches no case, so the getter returns False and
                    ' the setter does nothing.
                    IsBold = (m_lFontAttrCaption And c_lFontBitBold) = c_lFontBitBold
                Case c_lTypeValue
                    IsBold = (m_lFontAttrValue And c_lFontBitBold) = c_lFontBitBold
            End Select
        End Get
        Set(ByVal Value As Boolean)
            Select Case lType
                Case c_lTypeCaption
                    ' Xor flips the bit, so it runs only when the requested state differs;
                    ' otherwise a repeated call would undo it.
                    If Value = IsBold(lType) Then Exit Property
                    m_lFontAttrCaption = m_lFontAttrCaption Xor c_lFontBitBold
                Case c_lTypeValue
                    If Value = IsBold(lType) Then Exit Property
                    m_lFontAttrValue = m_lFontAttrValue Xor c_lFontBitBold

            End Select
        End Set
    End Property

    Public Property IsBoldCaption() As Boolean
        Get
            Return IsBold(c_lTypeCaption)
        End Get
        Set(ByVal Value As Boolean)
            IsBold(c_lTypeCaption) = Value
        End Set
    End Property

    Public Property IsBoldValue() As Boolean
        Get
            Return IsBold(c_lTypeValue)
        End Get
        Set(ByVal Value As Boolean)
            IsBold(c_lTypeValue) = Value
        End Set
    End Property

    Private Property IsItalic(ByVal lType As Long) As Boolean

        Get
            Select Case lType
                Case c_lTypeCaption
                    IsItalic = (m_lFontAttrCaption And c_lFontBitItalic) = c_lFontBitItalic
                Case c_lTypeValue
                    IsItalic = (m_lFontAttrValue And c_lFontBitItalic) = c_lFontBitItalic
            End Select
        End Get
        Set(ByVal Value As Boolean)
            Select Case lType
                Case c_lTypeCaption
                    If Value = IsItalic(lType) Then Exit Property
                    m_lFontAttrCaption = m_lFontAttrCaption Xor c_lFontBitItalic
                Case c_lTypeValue
                    If Value = IsItalic(lType) Then Exit Property
                    m_lFontAttrValue = m_lFontAttrValue Xor c_lFontBitItalic

            End Select
        End Set

    End Property

    Public Property IsItalicCaption() As Boolean
        Get
            Return IsItalic(c_lTypeCaption)
        End Get
        Set(ByVal Value As Boolean)
            If Value <> IsItalicCaption Then IsItalic(c_lTypeCaption) = Value
        End Set
    End Property

    Public Property IsItalicValue() As Boolean
        Get
            Return IsItalic(c_lTypeValue)
        End Get
        Set(ByVal Value As Boolean)
            If Value <> IsItalicValue Then IsItalic(c_lTypeValue) = Value

        End Set
    End Property


    Public Property LogoFilename() As String
        Get
            LogoFilename = m_sLogoFileName
        End Get
        Set(ByVal Value As String)
            m_sLogoFileName = Value
        End Set
    End Property
    Public Property LogoPositionRight() As Long
        Get
            LogoPositionRight = m_lLogoPositionRight
        End Get
        Set(ByVal Value As Long)
            m_lLogoPositionRight = Value
        End Set
    End Property
    Public Property PageNumber() As Long
        Get
            PageNumber = m_lPageNumber
        End Get
        Set(ByVal Value As Long)
            m_lPageNumber = Value
        End Set
    End Property
    Public Property RptItemName() As String
        Get
            RptItemName = m_sRptItemName
        End Get
        Set(ByVal Value As String)
            m_sRptItemName = Value
            ' Parsing overwrites PageNumber, TabIndex, ControlType and ControlIndex, so any of
            ' these set earlier are lost.
            SetRptAttributes(m_sRptItemName)
        End Set
    End Property
    Public Property TabIndex() As Long
        Get
            TabIndex = m_lTabIndex
        End Get
        Set(ByVal Value As Long)
            m_lTabIndex = Value
        End Set
    End Property

    Private Sub SetFontAttributes(ByVal sFontString As String, ByVal lType As Long)
        Dim sBuffer() As String
        ' The string must hold at least three ';'-separated parts (attribute mask, size, hex
        ' colour); fewer parts raise IndexOutOfRangeException, and non-numeric text fails the
        ' implicit conversion to Long. For example "5;10;FF" gives mask 5 (centre and bold), size
        ' 10 and colour 255.
        sBuffer = Split(sFontString, ";")

        Select Case lType
            Case c_lTypeCaption
                m_lFontAttrCaption = sBuffer(0)
                ' Masks above 15 are cut to 15, which turns on all four attribute bits.
                If m_lFontAttrCaption > 15 Then m_lFontAttrCaption = 15

                m_lFontSizeCaption = sBuffer(1)
                ' A size below 1 falls back to 8.
                If m_lFontSizeCaption < 1 Then m_lFontSizeCaption = 8

                ' The text is read as hexadecimal by prefixing "&H0", so "FF0000" becomes
                ' 16711680; negative results are clamped to 0.
                m_lFontColorCaption = CLng("&H0" + sBuffer(2))
                If m_lFontColorCaption < 0 Then m_lFontColorCaption = 0

            Case c_lTypeValue
                m_lFontAttrValue = sBuffer(0)
                If m_lFontAttrValue > 15 Then m_lFontAttrValue = 15

                m_lFontSizeValue = sBuffer(1)
                If m_lFontSizeValue < 1 Then m_lFontSizeValue = 8

                m_lFontColorValue = CLng("&H0" + sBuffer(2))
                If m_lFontColorValue < 0 Then m_lFontColorValue = 0
        End Select
    End Sub

    Private Sub SetRptAttributes(ByVal sRptName As String)
        Dim lSeperator As Long

        ' Example "P1_T12_C3": the 2nd character gives page 1 and the text from the 4th character
        ' on is "T12_C3", whose underscore is at position 4, so the tab index is 12, the control
        ' type "C" and the control index 3. The implicit conversions to Long throw on non-digits.
        m_lPageNumber = Mid(sRptName, 2, 1)
        sRptName = Mid(sRptName, 4)

        lSeperator = InStr(sRptName, "_")
        ' With no underscore lSeperator is 0 and the length passed to Mid is -2, which raises
        ' ArgumentException.
        m_lTabIndex = Mid(sRptName, 2, lSeperator - 2)
        m_sControlType = Mid(sRptName, lSeperator + 1, 1)
        m_lControlIndex = Mid(sRptName, lSeperator + 2)
    End Sub

    Private Sub SetTableName(ByVal sFieldName As String)
        Dim lSeperator As Long
        lSeperator = InStr(sFieldName, "_")
        ' Keeps the upper-cased text up to and including the first underscore and appends "T", so
        ' "abc_def" gives "ABC_T"; with no underscore only "T" remains.
        m_sDataTable = Left(sFieldName.ToUpper, lSeperator) + "T"
    End Sub

    Public Property Visible() As Boolean
        Get
            Return m_bVisible
        End Get
        Set(ByVal value As Boolean)
            m_bVisible = value
        End Set
    End Property

    ''' <summary>
    ''' Width has no unit or range check; a new item starts at 0.
    ''' </summary>
    Public Property Width() As Single
        Get
            Return m_sngWidth
        End Get
        Set(ByVal value As Single)
            m_sngWidth = value
        End Set
    End Property
#End Region
End Class
