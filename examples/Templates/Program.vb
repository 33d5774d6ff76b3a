Imports TORLATIX.Data.ValvaRia8.Templates

''' <summary>
''' Example for part 009, doing the host program's part: parses the template given on the command
''' line and prints what it holds, then adds pick-list items to fields, writes them into the file
''' and reads them again.
''' Usage: Templates.exe template grid[,grid...] expression[,expression...] [field key|text]...
''' </summary>
Module Program

    ''' <summary>
    ''' Arguments are positional: args(0) is the template file, args(1) lists grid names and args(2)
    ''' lists common expression names, both comma-separated, and from args(3) on they come in pairs
    ''' of field name and "key|text".
    ''' </summary>
    Sub Main(ByVal args() As String)
        Dim oParser As New TemplateParser(args(0))
        Console.WriteLine("Template {0} ({1})", oParser.TemplateName, oParser.TemplateFullName)

        For Each sGrid As String In args(1).Split(","c)
            ' The second count is taken from Fields(True), which is what gets printed as the
            ' number of visible columns.
            Console.WriteLine("[Grid {0}] {1} columns, {2} visible", sGrid, oParser.GetGrid(sGrid).Count, oParser.GetGrid(sGrid).Fields(True).Count)
            For Each oColumn As TemplateField In oParser.GetGrid(sGrid).Fields()
                With oColumn.StaticData
                    Console.WriteLine("  {0}: header={1} tooltip={2} editable={3} visible={4} width={5} align={6} type={7} required={8} transfer={9} maxlength={10} items={11}", _
                        .FieldName, .Header, .ToolTip, oColumn.Editable, oColumn.Visible, oColumn.FieldSize, .Alignment, .DataType, .InputRequired, .ValueTransfer, .MaxLength, ItemsText(oColumn.StaticData))
                End With
            Next
        Next

        ' Each name is looked up with GetCommon().Expression, and its value is printed.
        For Each sName As String In args(2).Split(","c)
            Console.WriteLine("[Common] {0}={1}", sName, oParser.GetCommon().Expression(sName).value)
        Next

        For Each oItem As RPTItem In oParser.GetRptItems()
            With oItem
                ' Format items {3}{4} print ControlType and ControlIndex with nothing between
                ' them, and the font colours use {10:X} and {16:X} to print in hex.
                Console.WriteLine("[RptItem {0}] page={1} type={2} control={3}{4} caption={5} datafield={6} table={7} font0={8}/{9}/{10:X} align={11} bold={12} italic={13} font1={14}/{15}/{16:X} align={17} bold={18} italic={19} logo={20} logoright={21} freetext={22} ctype={23} width={24} visible={25}", _
                    .RptItemName, .PageNumber, .TabIndex, .ControlType, .ControlIndex, .Caption, .DataField, .DataTable, _
                    .FontCaption, .FontSizeCaption, .FontColorCaption, .AlignmentCaption, .IsBoldCaption, .IsItalicCaption, _
                    .FontValue, .FontSizeValue, .FontColorValue, .AlignmentValue, .IsBoldValue, .IsItalicValue, _
                    .LogoFilename, .LogoPositionRight, .FreeText, .CTType, .Width, .Visible)
            End With
        Next

        Dim oPipeColors As TemplateParser.structPipeColor = oParser.GetPipeColors()
        Console.WriteLine("[PipeColors] field={0}", oPipeColors.evaluateField)
        ' When color is Nothing the loop is skipped, so only the evaluate field gets printed.
        If oPipeColors.color IsNot Nothing Then
            For Each oColor As TemplateParser.structPipeColorDef In oPipeColors.color
                ' X6 pads to at least six hex digits, so 255 prints as 0000FF.
                Console.WriteLine("  {0} -> {1:X6}", oColor.fieldValue, oColor.colorCode)
            Next
        End If

        Console.WriteLine("[Symbol_Manhole] field={0}", oParser.GetSymbolField("node"))
        PrintSymbols(oParser.GetColMHSymbol())
        Console.WriteLine("[Symbol_Obs]")
        PrintSymbols(oParser.GetColObsSymbol())
        Console.WriteLine("[Symbol_SectionEntry]")
        PrintSymbols(oParser.GetColEntrySymbol())

        For Each oCode As TemplateRehabCode In oParser.GetRehabCodes()
            Console.WriteLine("[Rehabilitation] {0}: code={1} color={2} description={3}", oCode.CodeKey, oCode.Code, oCode.CodeColor, oCode.CodeDesc)
        Next

        For Each oClass As TemplateColorDefinition In oParser.GetColorDefinitions()
            ' Definitions whose Color is 0 are not printed at all.
            If oClass.Color <> 0 Then
                ' CR-LF pairs in TextA become "|" so each definition stays on one output line,
                ' e.g. "a" CR-LF "b" prints as "a|b".
                Console.WriteLine("[ClassColorDefault] level={0} caption={1} color={2:X6} textA={3} textB={4}", _
                    oClass.Level, oClass.Caption, oClass.Color, Replace(oClass.TextA, vbCrLf, "|"), oClass.TextB)
            End If
        Next

        ' Five arguments is the least that names one field and one item, so shorter command lines
        ' stop after printing.
        If args.Length < 5 Then Exit Sub

        ' Pick-list editing: only the [Field] sections are loaded, items are added to the fields
        ' named on the command line and written into the file.
        Dim oEditor As New TemplateParser(args(0), TemplateParser.StaticFieldEnum.Field)
        ' With 7 arguments i takes 3 and 5, pairing (3,4) and (5,6), and with 6 arguments only i =
        ' 3 runs, so an unpaired last name is ignored.
        For i As Integer = 3 To args.Length - 2 Step 2
            Dim sParts() As String = args(i + 1).Split("|"c)
            Dim oField As TemplateStaticField = oEditor.GetField(args(i))
            ' The key is the first part and the text is the last, so "a|b|c" gives a and c, while
            ' a value without "|" such as "A" uses A for both.
            oField.AddListItem(New AnItem(sParts(0), sParts(sParts.Length - 1)))
            oField.Modified = True
        Next
        ' CommitChanges runs once, after every pair has been added and marked modified.
        oEditor.CommitChanges()

        ' A fresh parser reads the file again, so the printout shows what was written rather than
        ' what oEditor holds in memory.
        oParser = New TemplateParser(args(0))
        For i As Integer = 3 To args.Length - 2 Step 2
            Console.WriteLine("Written back: {0} items={1}", args(i), ItemsText(oParser.GetField(args(i))))
        Next
    End Sub

    ''' <summary>
    ''' Each item becomes "key|value" followed by a space, and the trailing space is trimmed off, so
    ''' a field with no items gives "".
    ''' </summary>
    Private Function ItemsText(ByVal oField As TemplateStaticField) As String
        Dim sText As String = ""
        For Each oItem As AnItem In oField.Items
            sText &= oItem.Key & "|" & oItem.value & " "
        Next
        Return sText.Trim
    End Function

    Private Sub PrintSymbols(ByVal colSymbols As Collection)
        ' Each element is cast to MHSymbol as the loop reads it, so an element of any other type
        ' throws InvalidCastException.
        For Each oSymbol As TemplateParser.MHSymbol In colSymbols
            Console.WriteLine("  {0}: {1}", oSymbol.MHSymb, oSymbol.MHText)
        Next
    End Sub

End Module
