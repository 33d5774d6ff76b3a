' Reads an INI-style template file into objects: field definitions, grids and their column widths,
' report items, common expressions, pipe colours, symbol lists, rehabilitation codes and colour
' classes. It can also write new list items of changed fields back into the file. ReadTemplate
' passes each non-blank line to CheckType, which hands a section header to that section's reader.
' Every reader takes further lines from the shared oReader into the shared line field; when it
' meets another known header it calls that section's reader and returns, so consecutive sections
' are parsed through nested calls. The second constructor instead scans the whole text for field
' sections, and CommitChanges uses the fields gathered that way.
Option Strict Off
Option Explicit On
Imports System.IO

Public Class TemplateParser

    ''' <summary>
    ''' Entries from [Symbol_Manhole], one per symbol text, added by ReadSymbol.
    ''' </summary>
    Private m_colMHSymb As New Collection
    ''' <summary>
    ''' Entries from [Symbol_Obs], filled the same way as m_colMHSymb.
    ''' </summary>
    Private m_colObsSymb As New Collection
    ''' <summary>
    ''' Passed as sType to ReadSymbol and GetSymbolField to pick the manhole collection;
    ''' m_csParamObs picks the obs collection.
    ''' </summary>
    Private Const m_csParamNode As String = "node"
    Private Const m_csParamObs As String = "obs"
    ''' <summary>
    ''' Entries from [Symbol_SectionEntry], filled by ReadLateralSymbol.
    ''' </summary>
    Private m_colEntrySymb As New Collection
    Private m_colRehabCodes As New Collection 'Collection für 9 "Spezialrehabkodes"
    Private m_colColorDefinitions As New Collection  'Collection für 9 Farbklassencodierungen
    ''' <summary>
    ''' Field definitions keyed by lower-cased field name; grid columns point to these shared
    ''' objects.
    ''' </summary>
    Private m_colFields As New Collection
    ''' <summary>
    ''' Grids keyed by lower-cased name, as created by GetGrid.
    ''' </summary>
    Private m_colGrids As New Collection
    ''' <summary>
    ''' Report items keyed by their item name.
    ''' </summary>
    Private m_colRPTItems As New Collection
    ''' <summary>
    ''' Receives the expressions of the [Common] section.
    ''' </summary>
    Private m_objCommon As New TemplateCommon

    ''' <summary>
    ''' Chooses what the second constructor loads; only Field loads anything.
    ''' </summary>
    Public Enum StaticFieldEnum
        Field = 0
        Grid = 1
        QueryBuilder = 2
        RptItem = 3
    End Enum
    ''' <summary>
    ''' One colour entry of [PipeColors]: a colour number and the field value it is tied to.
    ''' </summary>
    Public Structure structPipeColorDef
        Dim colorCode As Long
        Dim fieldValue As String
    End Structure
    ''' <summary>
    ''' The field whose values choose a colour, plus the colour entries in file order.
    ''' </summary>
    Public Structure structPipeColor
        Dim evaluateField As String
        Dim color() As structPipeColorDef
    End Structure
    ''' <summary>
    ''' Filled by ReadPipeColors and returned by GetPipeColors.
    ''' </summary>
    Private m_structPipeColor As structPipeColor

    ''' <summary>
    ''' Shared cursor over the template; every reader advances it, so a called reader continues
    ''' where its caller stopped.
    ''' </summary>
    Dim oReader As StreamReader
    ''' <summary>
    ''' Current line, shared by all readers; a reader that hands over to another leaves the header
    ''' line here for it.
    ''' </summary>
    Dim line As String = ""
    Dim SPath As String

    ''' <summary>
    ''' Parses the whole file at once; ReadTemplate throws when the file does not exist, and SPath
    ''' is set only after the parse returns.
    ''' </summary>
    Public Sub New(ByVal path As String)
        ReadTemplate(path)
        SPath = path
    End Sub

    ''' <summary>
    ''' Opens the file read-only and, for StaticFieldEnum.Field only, loads field sections through
    ''' LoadFields; the other values read nothing. Any exception ends construction with whatever was
    ''' collected so far, and the Finally block closes the reader and stream in every case.
    ''' </summary>
    Public Sub New(ByVal path As String, ByVal oStaticFieldEnum As StaticFieldEnum)
        Dim oFileStream As FileStream = Nothing

        Try
            SPath = path
            oFileStream = New FileStream(SPath, FileMode.Open, FileAccess.Read)
            oReader = New StreamReader(oFileStream)
            Select Case oStaticFieldEnum
                Case StaticFieldEnum.Field
                    LoadFields()
                Case StaticFieldEnum.Grid
                Case StaticFieldEnum.QueryBuilder
                Case StaticFieldEnum.RptItem
            End Select
        Catch ex As Exception
            Exit Sub
        Finally
            If Not oReader Is Nothing Then oReader.Close()
            If Not oFileStream Is Nothing Then oFileStream.Close()
        End Try
    End Sub

    Public ReadOnly Property TemplateName() As String
        Get
            Dim oFileinfo As New FileInfo(SPath)
            Return "" & oFileinfo.Name
        End Get
    End Property

    Public ReadOnly Property TemplateFullName() As String
        Get
            ' Prefixing "" turns an unset path into an empty string.
            Return "" & SPath
        End Get
    End Property

    ''' <summary>
    ''' Needs oReader open on the template, as the second constructor arranges, and reads the rest
    ''' of the stream at once. Each "[Field" occurrence becomes a TemplateStaticField built from the
    ''' match and the full text; only the first field with a given name is kept.
    ''' </summary>
    Public Sub LoadFields()
        Dim regFields As New System.Text.RegularExpressions.Regex("\[Field")
        Dim index As Integer
        Dim field As TemplateStaticField
        Dim count As Integer
        Dim content As String
        content = oReader.ReadToEnd()

        ' The match list is counted here and rebuilt for each index; both scans run over the same
        ' unchanged text, so index stays in range.
        count = regFields.Matches(content).Count
        For index = 0 To count - 1
            Dim fieldMatch As System.Text.RegularExpressions.Match = regFields.Matches(content).Item(index)
            If Not fieldMatch Is Nothing Then
                field = New TemplateStaticField(fieldMatch, content)
                ' The field's StateBits line is read as the whole parse reads it.
                Dim stateBitsMatch As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(field.ToString, "StateBits=(\d*)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                ' The captured digits may be empty; ReadStateBits counts an empty string as 0.
                If stateBitsMatch.Success Then ReadStateBits(field, stateBitsMatch.Groups(1).Value)
                If Not ModCustomMethods.CollectionContains(m_colFields, field.FieldName) Then
                    m_colFields.Add(field, field.FieldName.ToLower)
                End If
            End If
        Next index
    End Sub

    ''' <summary>
    ''' Writes back, for each field marked Modified, the list items its section text does not yet
    ''' hold. The file is read twice: once whole into strContent, which is edited in memory, and
    ''' once line by line to find field headers; the edited text then replaces the file. Nothing
    ''' happens when the path does not exist, and errors are shown in a message box instead of being
    ''' thrown.
    ''' </summary>
    Public Sub CommitChanges()
        Dim strLine As String = ""
        Dim oStreamWriter As StreamWriter = Nothing
        Dim oFileStream As FileStream = Nothing

        Dim strContent As String = ""

        Try
            If Not System.IO.File.Exists(SPath) Then Exit Sub

            oReader = New StreamReader(SPath)
            If oReader Is Nothing OrElse Not oReader.BaseStream.CanRead Then Exit Sub
            strContent = oReader.ReadToEnd()

            oReader.Close()


            oReader = New StreamReader(SPath)
            If oReader.BaseStream.CanRead Then

                Do While oReader.Peek() <> -1
                    strLine = oReader.ReadLine()

                    If InStr(strLine, "[Field", CompareMethod.Binary) > 0 Then
                        ' The header must start the line as "[Field " followed by the name.
                        ' Example: "[Field s_name]" has its ']' at position 14, so Substring(7, 14
                        ' - 8) gives "s_name".
                        Dim sFieldName As String = strLine.Substring(7, InStr(strLine, "]", CompareMethod.Binary) - 8)
                        ' GetField adds an empty field for a name it has not seen, so committing
                        ' can add entries to the field collection.
                        Dim oField As TemplateStaticField = GetField(sFieldName)
                        If oField Is Nothing Then Continue Do

                        If oField.Modified Then
                            ' A field whose section text no longer appears word for word in the
                            ' file is left as it is.
                            If strContent.Contains(oField.ToString) Then
                                Dim line_resume As String = ""
                                For Each oItem As AnItem In oField.Items
                                    ' Only items whose value does not already appear in the
                                    ' section text are appended, each as a new "ListItem=key|value"
                                    ' (the value alone for an item without a key)
                                    ' line after a CRLF.
                                    If Not oField.ToString.Contains(oItem.value) Then _
                                        line_resume += String.Format("{0}ListItem={1}{2}", Chr(13) & Chr(10), IIf(oItem.Key Is Nothing, "", oItem.Key & "|"), oItem.value)
                                Next

                                ' The old section text must be taken before AddNewItem, because it
                                ' is the text found in strContent; Replace then swaps only its
                                ' first occurrence, comparing as text.
                                Dim line_replace As String = oField.ToString
                                oField.AddNewItem(line_resume)
                                strContent = Replace(strContent, line_replace, oField.ToString, 1, 1, CompareMethod.Text)
                            End If
                        End If
                    End If
                Loop
            End If


            oReader.Close()

            ' The attribute is reset to Normal so a read-only file can be opened for writing;
            ' this also clears any other attributes. After writing, the file gets its own
            ' attributes again.
            Dim oAttributes As FileAttributes = File.GetAttributes(SPath)
            File.SetAttributes(SPath, FileAttributes.Normal)

            ' FileMode.Create truncates the existing file, so strContent becomes its whole new
            ' content.
            oFileStream = New FileStream(SPath, FileMode.Create, FileAccess.Write, FileShare.Write)
            If Not oFileStream Is Nothing Then
                oStreamWriter = New StreamWriter(oFileStream)
                If Not oStreamWriter Is Nothing Then
                    oStreamWriter.Write(strContent)
                End If
            End If

            ' The saved attributes are set back while the writer is still open; the writer and
            ' stream are closed in the Finally block.
            File.SetAttributes(SPath, oAttributes)

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Write into template error")
        Finally
            If Not oStreamWriter Is Nothing Then oStreamWriter.Close()
            If Not oReader Is Nothing Then oReader.Close()
            If Not oFileStream Is Nothing Then oFileStream.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Only clears the Modified flags, so a later CommitChanges skips every field; values and items
    ''' already set on the field objects are not touched here.
    ''' </summary>
    Public Sub RollBackChanges()
        Dim oField As TemplateStaticField

        For Each oField In m_colFields
            If oField.Modified Then oField.Modified = False
        Next
    End Sub

    ''' <summary>
    ''' Drives the section-by-section parse, reading with Encoding.Default. Any exception raised in
    ''' a section reader ends the parse without a message, keeping everything collected up to then,
    ''' and the Finally block closes the reader.
    ''' </summary>
    Private Sub ReadTemplate(ByVal path As String)
        If Not System.IO.File.Exists(path) Then
            Dim ex As New Exception("Wrong path ! File not Found in ReadTemplate(ByVal path As String)")
            Throw ex
        End If

        oReader = New StreamReader(path, System.Text.Encoding.Default)
        Try
            While oReader.Peek <> -1
                line = oReader.ReadLine

                ' Blank lines between sections are skipped; lines that are not headers, such as
                ' the body of [MHInfo] or [QueryBuilderInfo], reach CheckType and are dropped
                ' there.
                If Not line.Equals("") Then CheckType()
            End While 'sonst fehler
        Catch ex As Exception

        Finally
            oReader.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Looks for known section headers anywhere in the upper-cased line and starts the matching
    ''' reader, which then consumes that section from oReader. [QueryBuilderInfo] is recognised but
    ''' read by nothing, and a line matching no header is dropped.
    ''' </summary>
    Private Sub CheckType()
        line = line.TrimStart
        If line.Equals("") Then Exit Sub


        'sub für feld bearbeitung
        If StrContains(line.ToUpper, "[FIELD") Then
            ReadFieldInfo()
            'sub für grid bearbeitung
        ElseIf StrContains(line.ToUpper, "[GRID") Then
            ReadGridInfo()
        ElseIf StrContains(line.ToUpper, "[QUERYBUILDERINFO") Then
        ElseIf StrContains(line.ToUpper, "[RPTITEM") Then
            'sub für RPTITEM bearbeitung
            ReadRptItemInfo()
        ElseIf StrContains(line.ToUpper, "[COMMON]") Then
            'Gemeinsame Ausd³cke
            ReadCommonInfo()
        ElseIf StrContains(line.ToUpper, "[COLWIDTHS]") Then
            'Colwidths
            ReadColWidths()
        ElseIf StrContains(line.ToUpper, "[PIPECOLORS]") Then
            ReadPipeColors()
        ElseIf StrContains(line.ToUpper, "[SYMBOL_MANHOLE]") Then
            ReadSymbol(m_csParamNode)
        ElseIf StrContains(line.ToUpper, "[SYMBOL_OBS]") Then
            ReadSymbol(m_csParamObs)
        ElseIf StrContains(line.ToUpper, "[SYMBOL_SECTIONENTRY]") Then
            ReadLateralSymbol()
        ElseIf StrContains(line.ToUpper, "[REHABILITATION]") Then
            ReadRehabCode()
        ElseIf StrContains(line.ToUpper, "[CLASSCOLORDEFAULT]") Then
            'ColorCodes
            ReadColorDefinition()
        End If
        ''unkenntliche linie 
    End Sub

    ''' <summary>
    ''' Fills the field named in the current [Field ...] header, created through GetField if needed,
    ''' from the key=value lines that follow, up to a blank line or the end of the file. Keys are
    ''' found as substrings anywhere in the line, so the order of the tests decides which one wins;
    ''' DBTable and DefaultValue lines are read and dropped.
    ''' </summary>
    Private Sub ReadFieldInfo()
        Dim key As String
        Dim oField As TemplateStaticField

        key = NameFromSection(line)
        oField = GetField(key)
        Do While oReader.Peek <> -1
            line = oReader.ReadLine()
            line = line.TrimStart

            If line.Equals("") Then Exit Sub

            ' A line starting with '[' is not taken as a key; below, a [Grid header hands over to
            ' ReadGridInfo and an [MHInfo] header ends the field.
            If line.Substring(0, 1).Equals("[") Then
                'sub für neue Section
            Else
                If StrContains(line, "DBTable") Then
                    'nothing
                ElseIf StrContains(line, "StateBits") Then
                    ReadStateBits(oField, EqualationRightPart(line))
                ElseIf StrContains(line, "Header") Or line.Substring(0, 7).Equals("Caption") Then
                    oField.Header = EqualationRightPart(line)
                ElseIf StrContains(line, "ToolTip") Then
                    oField.ToolTip = EqualationRightPart(line)
                ElseIf StrContains(line, "DefaultValue") Then
                    'nothing
                ElseIf StrContains(line, "MaxLength") Then
                    ' Receives the text after '='; any conversion to the property's type happens
                    ' implicitly under Option Strict Off.
                    oField.MaxLength = EqualationRightPart(line)
                ElseIf StrContains(line, "ListItem") Then
                    ' Each ListItem line adds one item; AddListItem splits it into key and value.
                    AddListItem(oField, EqualationRightPart(line))
                End If
            End If

            If StrContains(line.ToUpper, "[GRID") Then
                ReadGridInfo()
            ElseIf StrContains(line.ToUpper, "[QUERYBUILDERINFO") Then
            ElseIf StrContains(line.ToUpper, "[RPTITEM") Then
            ElseIf StrContains(line.ToUpper, "[COMMON]") Then
            ElseIf StrContains(line.ToUpper, "[COLWIDTHS]") Then
            ElseIf StrContains(line.ToUpper, "[MHINFO]") Then
                Exit Sub 'MHInfo is last section
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Builds the columns of the grid named in the current header, in file order, from lines
    ''' "name=field;bits". A blank line ends the grid, and another known header passes control to
    ''' that section's reader before returning. Each column is a new TemplateField linked to the
    ''' shared static field of that name, created by GetField if its [Field] section has not been
    ''' read yet, so a later field section fills the same object.
    ''' </summary>
    Private Sub ReadGridInfo()
        Dim oTmpField As TemplateField
        Dim strName As String
        Dim oField As TemplateStaticField
        Dim oGrid As TemplateGrid
        Dim strStaticFieldName As String
        Dim stateBits As Integer

        strName = NameFromSection(line)
        oGrid = GetGrid(strName)
        Do While oReader.Peek <> -1
            oTmpField = New TemplateField()
            stateBits = 0
            line = oReader.ReadLine.TrimStart

            If line.Equals("") Then
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[FIELD") Then
                ReadFieldInfo()
                Exit Sub 'die nächste Section wurde in ReadFieldInfo aufgerufen
            ElseIf StrContains(line.ToUpper, "[QUERYBUILDERINFO") Then
                'read next Section
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[RPTITEM") Then
                'wir sind im RPTITEM
                ReadRptItemInfo()
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[COMMON]") Then
                'Gemeinsame Ausd³cke
                ReadCommonInfo()
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[COLWIDTHS]") Then
                'Colwidths
                ReadColWidths()
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[MHINFO]") Then
                Exit Sub 'MHInfo is last section
            End If

            ' Example: "F1=s_name;3" gives strTMP "s_name;3". The name is the text before the
            ' first ';', and Right(line, 8 - 7) takes "3" as the state bits. "F2=s_memo" names the
            ' field alone, with state bits 0.
            Dim strTMP As String = EqualationRightPart(line)
            If InStr(1, strTMP, ";", CompareMethod.Binary) = 0 Then
                strStaticFieldName = strTMP
            Else
                strStaticFieldName = Left(strTMP, InStr(1, strTMP, ";", CompareMethod.Binary) - 1)
                stateBits = Microsoft.VisualBasic.Right(line, Len(strTMP) - InStrRev(strTMP, ";"))
            End If

            ' (stateBits Or n) = stateBits holds exactly when bit n is set: with bits 3 the column
            ' is editable (1) and visible (2), with bits 2 visible but read-only, with no bits
            ' neither.
            If (stateBits Or 1) = stateBits Then
                oTmpField.Editable = True
            Else
                oTmpField.Editable = False
            End If

            If (stateBits Or 2) = stateBits Then
                oTmpField.Visible = True
            Else
                oTmpField.Visible = False
            End If
            oField = GetField(strStaticFieldName)
            oTmpField.StaticData = oField

            ' Columns are appended in the order of their lines; ReadColWidths later addresses them
            ' by this position.
            oGrid.AddField(oTmpField)
        Loop
    End Sub

    ''' <summary>
    ''' Creates a report item for the current [RptItem ...] header and sets its properties from the
    ''' lines that follow, until a blank line, the end of the file or another known header, which
    ''' goes to its reader. Example: "[RptItem P1_T2_L3]" has 18 characters; the name starts at
    ''' position 10, and Len - 10 = 8 characters leave out the closing ']', giving "P1_T2_L3".
    ''' </summary>
    Private Sub ReadRptItemInfo()
        Dim strName As String
        Dim oItem As New RPTItem

        ' The name is the collection key, so a second section with the same name makes Add throw,
        ' and ReadTemplate's handler then stops the parse.
        m_colRPTItems.Add(oItem, Mid(line, 10, Len(line) - 10))
        oItem.RptItemName = Mid(line, 10, Len(line) - 10)
        Do While oReader.Peek <> -1
            line = oReader.ReadLine.TrimStart
            If line.Equals("") Then
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[PIPECOLORS]") Then
                'Pipecolors
                ReadPipeColors()
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[SYMBOL_MANHOLE]") Then
                ReadSymbol(m_csParamNode)
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[SYMBOL_OBS]") Then
                ReadSymbol(m_csParamObs)
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[SYMBOL_SECTIONENTRY]") Then
                ReadLateralSymbol()
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[COLWIDTHS]") Then
                'Colwidths
                ReadColWidths()
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[REHABILITATION]") Then
                ReadRehabCode()
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[MHINFO]") Then
                Exit Sub 'MHInfo is last section
            ElseIf StrContains(line.ToUpper, "[CLASSCOLORDEFAULT") Then
                'ColorCodes
                ReadColorDefinition()
                Exit Sub
            End If

            strName = EqualationRightPart(line)
            Dim strNamePart As String = EqualationLeftPart(line)
            ' Keywords are searched in the whole lower-cased line, value included, and the first
            ' test that matches wins, so a line holding "caption" anywhere is taken as Caption.
            If StrContains(line.ToLower, "caption") Then
                oItem.Caption = strName
            ElseIf StrContains(line.ToLower, "datafield") Then
                oItem.DataField = strName
            ElseIf StrContains(line.ToLower, "font0") Then
                oItem.FontCaption = strName
            ElseIf StrContains(line.ToLower, "font1") Then
                oItem.FontValue = strName
            ElseIf StrContains(line.ToLower, "logofile") Then
                oItem.LogoFilename = strName
            ElseIf StrContains(line.ToLower, "logopositionright") Then
                oItem.LogoPositionRight = CLng(strName)
            ElseIf StrContains(line.ToLower, "freetext") Then
                oItem.FreeText = strName.Trim
            ElseIf StrContains(line.ToLower, "ctype") Then
                oItem.CTType = CLng(strName.Trim)
            ElseIf StrContains(line.ToLower, "width") Then
                ' Both ',' and '.' become the current culture's decimal separator so either
                ' spelling converts: "0.35" turns into "0,35" under a culture that uses a comma. A
                ' width of "0" leaves Width at its previous value.
                Dim strDecimalSep As String = System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator
                If strName.Trim <> "0" Then
                    oItem.Width = Replace(Replace(strName.Trim, ",", strDecimalSep), ".", strDecimalSep)
                End If
            ElseIf StrContains(line.ToLower, "visible") Then
                oItem.Visible = CInt(strName.Trim)
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Turns each line of [Common] into a named Expression in m_objCommon until a blank line, the
    ''' end of the file or another known header. Lines are not trimmed here, and a line commented
    ''' out with a leading ';' is still added, under its name without the ';'.
    ''' </summary>
    Private Sub ReadCommonInfo()
        Dim oExpression As Expression

        Do While oReader.Peek <> -1
            line = oReader.ReadLine
            If line.Equals("") Then
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[FIELD") Then
                ReadFieldInfo()
                Exit Sub 'die nächste Section wurde in ReadFieldInfo aufgerufen
            ElseIf StrContains(line.ToUpper, "[GRID") Then
                'wir sind im Grid
                ReadGridInfo()
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[QUERYBUILDERINFO") Then
                'read next Section
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[RPTITEM") Then
                'wir sind im RPTITEM
                ReadRptItemInfo()
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[COLWIDTHS]") Then
                'Colwidths
                ReadColWidths()
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[MHINFO]") Then
                Exit Sub 'MHInfo is last section
            End If

            oExpression = New Expression
            oExpression.Name = GetExpressionName(line)
            oExpression.value = GetExpressionValue(line)
            m_objCommon.AddExpression(oExpression)
        Loop
    End Sub

    ''' <summary>
    ''' Returns the text between the first space after '[' and the next ']'. Example: in "[Grid
    ''' grid_s]" the space is at 6 and ']' at 13, so Mid(line, 7, 6) gives "grid_s". The header word
    ''' itself is not checked.
    ''' </summary>
    Public Function NameFromSection(ByVal strLine As String) As String
        Dim strSectionName As String
        Dim StartPos As Integer
        Dim EndPos As Integer

        StartPos = InStr(1, strLine, "[", CompareMethod.Binary)
        StartPos = InStr(StartPos + 1, strLine, " ", CompareMethod.Binary)
        EndPos = InStr(StartPos + 1, strLine, "]", CompareMethod.Binary)
        strSectionName = Mid(strLine, StartPos + 1, EndPos - StartPos - 1)

        Return strSectionName
    End Function

    ''' <summary>
    ''' Returns the field with this name, creating and registering an empty one on first request, so
    ''' callers never get Nothing; the key is the lower-cased name.
    ''' </summary>
    Public Function GetField(ByVal strName As String) As TemplateStaticField
        Dim out As TemplateStaticField

        If Not ModCustomMethods.CollectionContains(m_colFields, strName) Then
            out = New TemplateStaticField
            out.FieldName = strName
            m_colFields.Add(out, out.FieldName.ToLower)
        Else
            out = m_colFields.Item(strName.ToLower)
        End If
        Return out
    End Function

    ''' <summary>
    ''' Assigns widths from lines "gridname=w1;w2;...", the i-th width going to the grid's i-th
    ''' column in the order ReadGridInfo added them. An unknown grid, or more widths than columns,
    ''' raises an error that the inner Try swallows, so the rest of that line is skipped and reading
    ''' goes on. A [ClassColorTemplate header ends this section without being read.
    ''' </summary>
    Private Sub ReadColWidths()
        Dim iLoopCount As Integer
        Dim iCount As Integer
        Dim j As Integer
        Dim oTmpField As TemplateField
        Dim oTmpGrid As TemplateGrid = Nothing
        Dim strGridName As String
        Dim strFieldSize As String

        Do While oReader.Peek <> -1
            line = oReader.ReadLine
            If line.Equals("") Then
                Exit Sub 'Colwidths is a child-section of a Grid
            ElseIf StrContains(line.ToUpper, "[FIELD") Then
                ReadFieldInfo()
                Exit Sub 'die nächste Section wurde in ReadFieldInfo aufgerufen
            ElseIf StrContains(line.ToUpper, "[GRID") Then
                'wir sind im Grid
                ReadGridInfo()
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[QUERYBUILDERINFO") Then
                'read next Section
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[RPTITEM") Then
                'wir sind im RPTITEM
                ReadRptItemInfo()
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[COMMON]") Then
                'Gemeinsame Ausd³cke
                ReadCommonInfo()
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[MHINFO]") Then
                Exit Sub 'MHInfo is last section
            ElseIf StrContains(line.ToUpper, "[PIPECOLORS]") Then
                ReadPipeColors()
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[SYMBOL_MANHOLE]") Then
                ReadSymbol(m_csParamNode)
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[SYMBOL_OBS]") Then
                ReadSymbol(m_csParamObs)
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[SYMBOL_SECTIONENTRY]") Then
                ReadLateralSymbol()
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[REHABILITATION]") Then
                ReadRehabCode()
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[CLASSCOLORTEMPLATE") Then
                'ColorCodes
                Exit Sub
            End If


            Try
                j = 0

                strGridName = EqualationLeftPart(line)
                oTmpGrid = m_colGrids.Item(strGridName)
                line = EqualationRightPart(line)
                If oTmpGrid.Count > 0 Then
                    If StrContains(line, ";") Then
                        iCount = getOccurences(line, ";"c) + 1

                        For iLoopCount = 1 To iCount
                            strFieldSize = getRightFromToken(line, ";", iLoopCount, strGridName)
                            ' When the second or third width is 0.027 (with a point, or with a
                            ' comma in grid_s) and that column is not s_status1 or s_status2, two
                            ' widths are skipped and later widths shift back by j = 2. Example:
                            ' columns A, B, C with "10;0.027;0.027;20;30": A gets 10, B gets the
                            ' fourth width 20, then at index 5 C gets 30.
                            If (strFieldSize.Equals("0.027") Or strFieldSize.Equals("0,027") And strGridName.Equals("grid_s")) And (iLoopCount = 2 Or iLoopCount = 3) Then ' s_status1/s_status2
                                If CType(oTmpGrid.Fields(True).Item(iLoopCount), TemplateField).StaticData.FieldName.ToLower.Equals("s_status1") Or _
                                     CType(oTmpGrid.Fields(True).Item(iLoopCount), TemplateField).StaticData.FieldName.ToLower.Equals("s_status2") Then ' s_status1/s_status2
                                    oTmpField = oTmpGrid.Fields(True).Item(iLoopCount)
                                    oTmpField.FieldSize = strFieldSize
                                Else
                                    ' s_status1/s_status2 oculto en XML
                                    iLoopCount += 2
                                    j = 2
                                    oTmpField = oTmpGrid.Fields(True).Item(iLoopCount - j)
                                    oTmpField.FieldSize = getRightFromToken(line, ";", iLoopCount, strGridName)
                                End If
                            Else
                                oTmpField = oTmpGrid.Fields(True).Item(iLoopCount - j)
                                oTmpField.FieldSize = strFieldSize
                            End If
                        Next
                        j = 0
                    Else
                        ' A value without ';' is the width of the first column only.
                        oTmpField = oTmpGrid.Fields(True).Item(1)
                        oTmpField.FieldSize = line
                    End If
                End If
            Catch ex As Exception
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' Counts aChar in str; ReadColWidths adds one to get the number of widths.
    ''' </summary>
    Private Function getOccurences(ByVal str As String, ByVal aChar As Char) As Integer
        Dim count As Integer
        Dim g As Char
        Dim index As Integer

        For index = 0 To str.Length - 1
            g = str.Chars(index)
            If (g.Equals(aChar)) Then
                count += 1
            End If
        Next

        getOccurences = count
    End Function

    ''' <summary>
    ''' Decodes a field's StateBits: 8 sets ValueTransfer, 4 makes input optional, 1 or else 2 picks
    ''' centre or right alignment, and the first set bit among 16, 64, 128, 256, 512, 32 picks the
    ''' data type, Text otherwise. Example: 20 = 16 + 4 gives DateTime, input not required, left
    ''' aligned, no value transfer; 48 = 32 + 16 gives DateTime because 16 is tested before 32. An
    ''' empty value counts as 0: Text, required, left aligned.
    ''' </summary>
    Private Sub ReadStateBits(ByVal templateStaticField As TemplateStaticField, ByVal strValue As String)
        Dim stateBits As Integer
        If Len(strValue) = 0 Then
            stateBits = 0
        Else
            stateBits = CInt(strValue)
        End If

        If (stateBits Or 8) = stateBits Then
            templateStaticField.ValueTransfer = True
        Else
            templateStaticField.ValueTransfer = False
        End If

        If (stateBits Or 4) = stateBits Then
            templateStaticField.InputRequired = False
        Else
            templateStaticField.InputRequired = True
        End If

        If (stateBits Or 1) = stateBits Then
            templateStaticField.Alignment = TemplateStaticField.g_Alignment.PosCenter
        ElseIf (stateBits Or 2) = stateBits Then
            templateStaticField.Alignment = TemplateStaticField.g_Alignment.PosRight
        Else
            templateStaticField.Alignment = TemplateStaticField.g_Alignment.PosLeft
        End If

        If (stateBits Or 16) = stateBits Then
            templateStaticField.DataType = TemplateStaticField.g_DataType.DateTime
        ElseIf (stateBits Or 64) = stateBits Then
            templateStaticField.DataType = TemplateStaticField.g_DataType.NumericDecimal
        ElseIf (stateBits Or 128) = stateBits Then
            templateStaticField.DataType = TemplateStaticField.g_DataType.NumericInteger
        ElseIf (stateBits Or 256) = stateBits Then
            templateStaticField.DataType = TemplateStaticField.g_DataType.DateOnly
        ElseIf (stateBits Or 512) = stateBits Then
            templateStaticField.DataType = TemplateStaticField.g_DataType.TimeOnly
        ElseIf (stateBits Or 32) = stateBits Then
            templateStaticField.DataType = TemplateStaticField.g_DataType.FileName
        Else
            templateStaticField.DataType = TemplateStaticField.g_DataType.Text
        End If
    End Sub

    ''' <summary>
    ''' Splits "key|value" at the first '|': "A|Alpha|x" gives Key "A" and value "Alpha|x". Without
    ''' '|' the whole text is the value and Key is left unset, which CommitChanges writes back as a
    ''' bare value.
    ''' </summary>
    Private Sub AddListItem(ByVal templateStaticField As TemplateStaticField, ByVal strValue As String)
        Dim oItem As New AnItem

        If InStr(1, strValue, "|", CompareMethod.Binary) <> 0 Then
            oItem.Key = Left(strValue, InStr(1, strValue, "|", CompareMethod.Binary) - 1)
            oItem.value = Microsoft.VisualBasic.Right(strValue, Len(strValue) - InStr(strValue, "|", CompareMethod.Binary))
        Else
            oItem.value = strValue
        End If

        templateStaticField.AddListItem(oItem)
    End Sub

    ''' <summary>
    ''' Same create-on-demand lookup as GetField; the grid's Name is stored lower-cased, the same as
    ''' its key.
    ''' </summary>
    Public Function GetGrid(ByVal strName As String) As TemplateGrid
        Dim out As TemplateGrid
        Dim strGridName As String = strName.ToLower()

        If Not ModCustomMethods.CollectionContains(m_colGrids, strGridName) Then
            out = New TemplateGrid
            out.Name = strName.ToLower
            m_colGrids.Add(out, out.Name)
        Else
            out = m_colGrids.Item(strGridName)
        End If
        Return out
    End Function

    ''' <summary>
    ''' Text before the first '=': "Caption=A=B" gives "Caption"; an empty line or one without '='
    ''' gives "".
    ''' </summary>
    Private Function EqualationLeftPart(ByVal str As String) As String
        Dim strTmp As String = ""
        If Not str = "" And StrContains(str, "=") Then
            strTmp = str.Substring(0, str.IndexOf("="))
        End If
        Return strTmp
    End Function

    ''' <summary>
    ''' Returns the i-th piece, counting from 1, of str split on the first character of token; i is
    ''' not changed although passed ByRef.
    ''' </summary>
    Private Function getRightFromToken(ByVal str As String, ByVal token As String, ByRef i As Integer, ByVal strGridName As String) As String
        Dim s As String = str
        Dim arr() As String = s.Split(CChar(token))

        Return arr(i - 1)
    End Function

    ''' <summary>
    ''' Text after the first '=': "Caption=A=B" gives "A=B"; an empty line or one without '=' gives
    ''' "".
    ''' </summary>
    Private Function EqualationRightPart(ByVal str As String) As String
        Dim strTmp As String = ""
        If Not str = "" And StrContains(str, "=") Then
            strTmp = str.Substring(str.IndexOf("=") + 1)
        End If
        Return strTmp
    End Function

    ''' <summary>
    ''' A leading ';' marks a commented-out expression; its name is taken without the ';'. Example:
    ''' ";Foo=1" has '=' at 5, so Mid(2, 3) gives "Foo".
    ''' </summary>
    Public Function GetExpressionName(ByVal strExpression As String) As String
        strExpression = strExpression.TrimStart

        If Left(strExpression, 1) = ";" Then
            'Ausdruck auskommentiert
            GetExpressionName = Mid(strExpression, 2, InStr(1, strExpression, "=", CompareMethod.Binary) - 2)
        Else
            GetExpressionName = Left(strExpression, InStr(1, strExpression, "=", CompareMethod.Binary) - 1)
        End If
    End Function

    ''' <summary>
    ''' Everything after the first '=', with trailing spaces removed; a line without '=' is returned
    ''' whole.
    ''' </summary>
    Public Function GetExpressionValue(ByVal strExpression As String) As String
        GetExpressionValue = RTrim(Microsoft.VisualBasic.Right(strExpression, Len(strExpression) - InStr(1, strExpression, "=", CompareMethod.Binary)))
    End Function

    ''' <summary>
    ''' The getters below return the parser's own objects, so changes made by callers show up here
    ''' as well.
    ''' </summary>
    Public Function GetCommon() As TemplateCommon
        Return m_objCommon
    End Function

    Public Function GetColorDefinitions() As Collection
        Return m_colColorDefinitions
    End Function

    Public Function GetRehabCodes() As Collection
        Return m_colRehabCodes
    End Function

    ''' <summary>
    ''' Looks up a rehabilitation code by exact CodeKey and adds a new one with empty Code,
    ''' CodeColor and CodeDesc when none exists, so it never returns Nothing; ReadRehabCode uses -1
    ''' and 0 as its defaults instead.
    ''' </summary>
    Public Function GetRehabCode(ByVal sCodeKey As String) As TemplateRehabCode
        Dim oRc As TemplateRehabCode = Nothing

        For Each oRehabCode As TemplateRehabCode In m_colRehabCodes
            If oRehabCode.CodeKey = sCodeKey Then
                oRc = oRehabCode
                Exit For
            End If
        Next

        If oRc Is Nothing Then
            oRc = New TemplateRehabCode
            m_colRehabCodes.Add(oRc, sCodeKey)
            With oRc
                .CodeKey = sCodeKey
                .Code = ""
                .CodeColor = ""
                .CodeDesc = ""
            End With
        End If

        Return oRc
    End Function

    Public Function GetRptItems() As Collection
        Return m_colRPTItems
    End Function

    ''' <summary>
    ''' Finds the item named "P&lt;page&gt;_T&lt;report type&gt;_&lt;control type&gt;&lt;index&gt;";
    ''' page 1, RptType 2, type "L" and index 3 give "P1_T2_L3". A missing item is created,
    ''' registered and filled with page, tab, control type and index from the arguments.
    ''' </summary>
    Public Function GetRptItem(ByVal iPage As Integer, ByVal sType As String, ByVal iFieldIndex As Integer, ByVal Rpt As ClsReport) As RPTItem
        Dim oSelectedRptItem As RPTItem = Nothing
        For Each oRptItem As RPTItem In m_colRPTItems
            If oRptItem.RptItemName = "P" & iPage & "_T" & Rpt.RptType & "_" & sType & iFieldIndex Then
                oSelectedRptItem = oRptItem
                Exit For
            End If
        Next
        If oSelectedRptItem Is Nothing Then
            oSelectedRptItem = New RPTItem()
            m_colRPTItems.Add(oSelectedRptItem, "P" & iPage & "_T" & Rpt.RptType & "_" & sType & iFieldIndex)
            With oSelectedRptItem
                .RptItemName = "P" & iPage & "_T" & Rpt.RptType & "_" & sType & iFieldIndex
                .TabIndex = Rpt.RptType
                .PageNumber = iPage
                .ControlType = sType
                .ControlIndex = iFieldIndex
            End With
        End If
        Return oSelectedRptItem
    End Function

    ''' <summary>
    ''' Returns a copy of the structure, but its color array is the same array object the parser
    ''' holds.
    ''' </summary>
    Public Function GetPipeColors() As structPipeColor
        Return m_structPipeColor
    End Function

    Public Function GetColMHSymbol() As Collection
        Return m_colMHSymb
    End Function

    Public Function GetColObsSymbol() As Collection
        Return m_colObsSymb
    End Function

    Public Function GetColEntrySymbol() As Collection
        Return m_colEntrySymb
    End Function

    Private m_sMHSymbolField As String
    ''' <summary>
    ''' Only the manhole type has a symbol field; it is set by a SymbolField line in
    ''' [Symbol_Manhole] and stays unset until such a line is read.
    ''' </summary>
    Public Function GetSymbolField(ByVal sType As String) As String
        If sType = m_csParamNode Then
            Return m_sMHSymbolField
        Else
            Return ""

        End If
    End Function

    ''' <summary>
    ''' Fills the colour classes from lines such as "ButtonColor3=255", where the last character of
    ''' the name picks the level, so levels are single digits. On first use it creates ten default
    ''' entries keyed "0" to "9". Unlike the other readers, blank lines do not end this section;
    ''' only another known header or the end of the file does.
    ''' </summary>
    Private Sub ReadColorDefinition()
        Dim iLevel As Integer
        Dim strValue As String
        Dim oColorDefinition As TemplateColorDefinition

        If m_colColorDefinitions.Count = 0 Then
            For iLevel = 0 To 9
                oColorDefinition = New TemplateColorDefinition
                oColorDefinition.Color = 0
                oColorDefinition.Level = CStr(iLevel)
                oColorDefinition.TextA = ""
                oColorDefinition.TextB = ""
                m_colColorDefinitions.Add(oColorDefinition, iLevel.ToString)
            Next
        End If

        Do While oReader.Peek <> -1
            line = oReader.ReadLine.TrimStart
            If line.Equals("") Then
            ElseIf StrContains(line.ToUpper, "[CLASSCOLORTEMPLATE") Then
                Exit Sub 'ColorCodes
            ElseIf StrContains(line.ToUpper, "[PIPECOLORS]") Then
                ReadPipeColors()
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[SYMBOL_MANHOLE]") Then
                ReadSymbol(m_csParamNode)
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[SYMBOL_OBS]") Then
                ReadSymbol(m_csParamObs)
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[SYMBOL_SECTIONENTRY]") Then
                ReadLateralSymbol()
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[COLWIDTHS]") Then
                'Colwidths
                ReadColWidths()
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[REHABILITATION]") Then
                ReadRehabCode()
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[MHINFO]") Then
                Exit Sub 'MHInfo is last section
            End If

            If Not line.Equals("") Then
                strValue = EqualationRightPart(line)
                Dim strNamePart As String = EqualationLeftPart(line)

                ' Lines whose name does not end in a digit are ignored, and an empty value keeps
                ' the defaults; in TextA and TextB the marker <vbCrLf> becomes a line break.
                If IsNumeric(Microsoft.VisualBasic.Right(strNamePart, 1)) Then
                    iLevel = CInt(Microsoft.VisualBasic.Right(strNamePart, 1))
                    oColorDefinition = CType(m_colColorDefinitions.Item(iLevel.ToString), TemplateColorDefinition)
                    If strValue <> "" Then
                        If StrContains(strNamePart.ToUpper, "BUTTONCOLOR" & iLevel) Then
                            oColorDefinition.Color = CLng(strValue)
                        ElseIf StrContains(strNamePart.ToUpper, "BUTTONCAPTION" & iLevel) Then
                            oColorDefinition.Caption = strValue
                        ElseIf StrContains(strNamePart.ToUpper, "TEXTA" & iLevel) Then
                            oColorDefinition.TextA = Replace(strValue, "<vbCrLf>", vbCrLf)
                        ElseIf StrContains(strNamePart.ToUpper, "TEXTB" & iLevel) Then
                            oColorDefinition.TextB = Replace(strValue, "<vbCrLf>", vbCrLf)
                        End If
                    End If
                    Continue Do
                End If
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Reads the evaluatefield line and the "color" lines "code, value" into m_structPipeColor,
    ''' growing the array by one per colour line. i starts at 0 on each call, so a second
    ''' [PipeColors] section overwrites the list from the start and trims it to its own length.
    ''' </summary>
    Private Sub ReadPipeColors()
        Dim strValue As String
        Dim i As Integer
        Dim k As Integer
        Dim strColor As String
        Dim strFieldValue As String

        i = 0
        Do While oReader.Peek <> -1
            line = oReader.ReadLine.TrimStart
            If line.Equals("") Then
                Exit Sub 'PipeColors is a child-section of a Grid
            ElseIf StrContains(line.ToUpper, "[COLWIDTHS]") Then
                'Colwidths
                ReadColWidths()
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[SYMBOL_MANHOLE]") Then
                ReadSymbol(m_csParamNode)
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[SYMBOL_OBS]") Then
                ReadSymbol(m_csParamObs)
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[SYMBOL_SECTIONENTRY]") Then
                ReadLateralSymbol()
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[MHINFO]") Then
                Exit Sub 'MHInfo is last section
            End If

            strValue = EqualationRightPart(line)
            Dim strNamePart As String = EqualationLeftPart(line)
            ' evaluatefield is tested first; any other name containing "color" adds an entry.
            If StrContains(strNamePart.ToLower, "evaluatefield") Then
                m_structPipeColor.evaluateField = strValue
            ElseIf StrContains(strNamePart.ToLower, "color") Then
                ReDim Preserve m_structPipeColor.color(i)
                ' Example: "Color1=&HFF, 5" gives colour text "&HFF", which CLng reads as hex 255,
                ' and field value "5" after the last comma. Without a comma, k becomes length + 1
                ' and InStrRev gives 0, so "255" yields colour 255 and field value "255".
                k = InStr(strValue, ",")
                If k = 0 Then k = strValue.Length + 1
                strColor = Trim(Mid(strValue, 1, k - 1))
                If Left(strColor, 2) = "&H" Then
                    strColor = "" & CLng(strColor)
                End If
                m_structPipeColor.color(i).colorCode = CLng(strColor)
                k = InStrRev(strValue, ",")
                strFieldValue = Trim(Mid(strValue, k + 1))
                m_structPipeColor.color(i).fieldValue = strFieldValue
                i = i + 1
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Collects codes from lines "&lt;key&gt;=code", "&lt;key&gt;Color=..." and
    ''' "&lt;key&gt;Description=...", all lines for one key filling one TemplateRehabCode. Example:
    ''' "R1=A", "R1Color=255" and "R1Description=Text" give key "R1" with Code "A", CodeColor "255"
    ''' and CodeDesc "Text".
    ''' </summary>
    Private Sub ReadRehabCode()
        Dim strValue As String

        Do While oReader.Peek <> -1
            line = oReader.ReadLine.TrimStart
            If line.Equals("") Then
                Exit Sub 'RehabCodes is a child-section of a Grid
            ElseIf StrContains(line.ToUpper, "[COLWIDTHS]") Then
                'Colwidths
                ReadColWidths()
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[SYMBOL_MANHOLE]") Then
                ReadSymbol(m_csParamNode)
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[SYMBOL_OBS]") Then
                ReadSymbol(m_csParamObs)
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[SYMBOL_SECTIONENTRY]") Then
                ReadLateralSymbol()
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[MHINFO]") Then
                Exit Sub 'MHInfo is last section
            End If

            strValue = EqualationRightPart(line)
            Dim sCodeKey As String
            Dim strNamePart As String = EqualationLeftPart(line)
            If StrContains(strNamePart.ToUpper, "COLOR") Then
                ' The key is the part of the name before COLOR or DESCRIPTION, found without
                ' regard to case; a name containing COLOR is taken as a colour line first.
                sCodeKey = Left(strNamePart, InStr(strNamePart.ToUpper, "COLOR", CompareMethod.Binary) - 1)
            ElseIf StrContains(strNamePart.ToUpper, "DESCRIPTION") Then
                sCodeKey = Left(strNamePart, InStr(strNamePart.ToUpper, "DESCRIPTION", CompareMethod.Binary) - 1)
            Else
                sCodeKey = strNamePart
            End If

            Dim oRc As TemplateRehabCode = Nothing
            For Each oRehabCode As TemplateRehabCode In m_colRehabCodes
                If oRehabCode.CodeKey = sCodeKey Then
                    oRc = oRehabCode
                    Exit For
                End If
            Next

            ' The entry is created by the first line for its key, whichever kind comes first, with
            ' Code -1 and CodeColor 0 until they are set.
            If oRc Is Nothing Then
                oRc = New TemplateRehabCode
                m_colRehabCodes.Add(oRc, sCodeKey)
                With oRc
                    .CodeKey = sCodeKey
                    .Code = -1
                    .CodeColor = 0
                    .CodeDesc = ""
                End With
            End If

            If StrContains(strNamePart.ToUpper, "COLOR") Then
                oRc.CodeColor = strValue
            ElseIf StrContains(strNamePart.ToUpper, "DESCRIPTION") Then
                oRc.CodeDesc = strValue
            Else
                oRc.CodeKey = strNamePart
                oRc.Code = strValue
            End If
        Loop
    End Sub

    ''' <summary>
    ''' One symbol entry: a text and the number from its SymbolN key. Being a structure, it is
    ''' copied when added to a collection, so the readers can reuse one variable.
    ''' </summary>
    Public Structure MHSymbol
        Public MHText As String
        Public MHSymb As Integer
        Public SymbolField As String
    End Structure

    ''' <summary>
    ''' Reads [Symbol_Manhole] (sType "node") or [Symbol_Obs] (sType "obs") until a blank line, the
    ''' end of the file or another known header. Each "SymbolN=t1,t2,..." line with N from 1 to 24
    ''' adds one MHSymbol per comma-separated text, all with MHSymb = N, to m_colMHSymb or
    ''' m_colObsSymb. A SymbolField line sets the manhole symbol field, or "nodename" when its value
    ''' is empty.
    ''' </summary>
    Private Sub ReadSymbol(ByVal sType As String)
        Dim i As Integer
        Dim j As Integer
        Dim strValue As String
        Dim strNamePart As String
        Dim loc As Integer
        Dim elementanzahl As Integer
        Dim n As Integer
        Dim MHSymb As New MHSymbol

        Do While oReader.Peek <> -1
            line = oReader.ReadLine.TrimStart
            If line.Equals("") Then
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[COLWIDTHS]") Then
                'Colwidths
                ReadColWidths()
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[PIPECOLORS]") Then
                ReadPipeColors()
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[SYMBOL_MANHOLE]") Then
                ReadSymbol(m_csParamNode)
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[SYMBOL_OBS]") Then
                ReadSymbol(m_csParamObs)
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[SYMBOL_SECTIONENTRY]") Then
                ReadLateralSymbol()
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[REHABILITATION]") Then
                ReadRehabCode()
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[MHINFO]") Then
                Exit Sub 'MHInfo is last section
            End If

            strValue = EqualationRightPart(line)
            strNamePart = EqualationLeftPart(line)
            MHSymb.MHText = ""
            MHSymb.MHSymb = 0
            elementanzahl = 0
            If strNamePart.ToLower.Equals("symbolfield") Then
                If sType = m_csParamNode Then
                    If strValue.Equals("") Then
                        m_sMHSymbolField = "nodename"
                    Else
                        m_sMHSymbolField = strValue
                    End If
                End If

            Else
                For n = 1 To 24
                    ' The name must equal "Symbol" plus the number exactly, with that case.
                    If strNamePart = "Symbol" & n Then
                        ' The first loop counts commas. Example: "A, B, C" has two, so j runs 0 to
                        ' 2 and three entries are added, "A", " B" and "C"; only the last text is
                        ' trimmed. An empty value adds one entry with empty text.
                        For i = 1 To Len(strValue)
                            loc = InStr(i, strValue, ",")
                            If loc <= 0 Then Exit For
                            elementanzahl = elementanzahl + 1
                            i = loc
                        Next
                        i = 0
                        For j = 0 To elementanzahl
                            loc = InStr(i + 1, strValue, ",")
                            If loc > 0 Then
                                MHSymb.MHText = Mid(strValue, i + 1, loc - i - 1)
                                i = loc
                            Else
                                MHSymb.MHText = Trim(Mid(strValue, i + 1))
                            End If
                            If n <= 7 Then
                                MHSymb.MHSymb = n
                            Else
                                MHSymb.MHSymb = n
                            End If
                            If sType = m_csParamNode Then
                                m_colMHSymb.Add(MHSymb)
                            ElseIf sType = m_csParamObs Then
                                m_colObsSymb.Add(MHSymb)
                            End If

                        Next
                    End If
                Next
            End If

        Loop
    End Sub

    ''' <summary>
    ''' Parses [Symbol_SectionEntry] the same way as ReadSymbol, but accepts Symbol1 to Symbol10 and
    ''' Symbol100 to Symbol110, all stored in m_colEntrySymb with their number; there is no
    ''' SymbolField line here.
    ''' </summary>
    Private Sub ReadLateralSymbol()
        Dim i As Integer
        Dim j As Integer
        Dim strValue As String
        Dim strNamePart As String
        Dim loc As Integer
        Dim elementanzahl As Integer
        Dim n As Integer

        Dim MHSymb As New MHSymbol

        Do While oReader.Peek <> -1
            line = oReader.ReadLine.TrimStart
            If line.Equals("") Then
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[COLWIDTHS]") Then
                'Colwidths
                ReadColWidths()
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[PIPECOLORS]") Then
                ReadPipeColors()
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[SYMBOL_MANHOLE]") Then
                ReadSymbol(m_csParamNode)
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[SYMBOL_OBS]") Then
                ReadSymbol(m_csParamObs)
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[SYMBOL_SECTIONENTRY]") Then
                ReadLateralSymbol()
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[REHABILITATION]") Then
                ReadRehabCode()
                Exit Sub
            ElseIf StrContains(line.ToUpper, "[MHINFO]") Then
                Exit Sub 'MHInfo is last section
            End If

            strValue = EqualationRightPart(line)
            strNamePart = EqualationLeftPart(line)
            MHSymb.MHText = ""
            MHSymb.MHSymb = 0
            elementanzahl = 0
            For n = 1 To 10
                If strNamePart = "Symbol" & n Then
                    For i = 1 To Len(strValue)
                        loc = InStr(i, strValue, ",")
                        If loc <= 0 Then Exit For
                        elementanzahl = elementanzahl + 1
                        i = loc

                    Next
                    i = 0
                    For j = 0 To elementanzahl
                        loc = InStr(i + 1, strValue, ",")
                        If loc > 0 Then
                            MHSymb.MHText = Mid(strValue, i + 1, loc - i - 1)
                            i = loc
                        Else
                            MHSymb.MHText = Trim(Mid(strValue, i + 1))
                        End If
                        MHSymb.MHSymb = n
                        m_colEntrySymb.Add(MHSymb)
                    Next
                End If
            Next

            For n = 100 To 110
                If strNamePart = "Symbol" & n Then
                    For i = 1 To Len(strValue)
                        loc = InStr(i, strValue, ",")
                        If loc <= 0 Then Exit For
                        elementanzahl = elementanzahl + 1
                        i = loc
                    Next
                    i = 0
                    For j = 0 To elementanzahl
                        loc = InStr(i + 1, strValue, ",")
                        If loc > 0 Then
                            MHSymb.MHText = Mid(strValue, i + 1, loc - i - 1)
                            i = loc
                        Else
                            MHSymb.MHText = Trim(Mid(strValue, i + 1))
                        End If
                        MHSymb.MHSymb = n
                        m_colEntrySymb.Add(MHSymb)
                    Next
                End If
            Next
        Loop
    End Sub
End Class
