Imports System.IO
Imports NUnit.Framework
Imports TORLATIX.Data.ValvaRia8.Templates

''' <summary>
''' Part 009 through its public calls. Each test works on its own copy of the sample template
''' (examples/Templates/Sample.tpl) or on a few lines it writes itself.
''' </summary>
<TestFixture>
Public Class TemplateParserTests

    ''' <summary>
    ''' Each test gets a fresh copy named by a GUID, so its edits and its read-only flag never reach
    ''' another test.
    ''' </summary>
    Private m_sPath As String

    <SetUp>
    Public Sub CopySample()
        m_sPath = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".tpl")
        ' Sample.tpl must be copied into the test output folder.
        File.Copy(Path.Combine(TestContext.CurrentContext.TestDirectory, "Sample.tpl"), m_sPath)
    End Sub

    <TearDown>
    Public Sub DeleteCopy()
        ' The attributes are reset first because a read-only file cannot be deleted, and one test
        ' leaves its copy read-only.
        File.SetAttributes(m_sPath, FileAttributes.Normal)
        File.Delete(m_sPath)
    End Sub

    Private Function ParseLines(ByVal ParamArray sLines() As String) As TemplateParser
        ' Replaces the copy's content with the given lines joined by CRLF, so the parser sees only
        ' those lines.
        File.WriteAllText(m_sPath, String.Join(vbCrLf, sLines))
        Return New TemplateParser(m_sPath)
    End Function

    Private Sub AddItem(ByVal oEditor As TemplateParser, ByVal sField As String, ByVal sKey As String, ByVal sValue As String)
        oEditor.GetField(sField).AddListItem(New AnItem(sKey, sValue))
        ' Every editing test sets Modified right after adding an item and before calling
        ' CommitChanges.
        oEditor.GetField(sField).Modified = True
    End Sub

    ' Jobs

    <Test>
    Public Sub ParsesTheWholeTemplate()
        Dim oParser As New TemplateParser(m_sPath)

        Assert.AreEqual("Section name", oParser.GetField("s_name").Header)
        Assert.AreEqual(5, oParser.GetGrid("grid_s").Count)
        Assert.AreEqual("0.15", oParser.GetGrid("grid_s").Field("s_material").FieldSize)
        Assert.AreEqual("m", oParser.GetCommon().Expression("Unit").value)
        Assert.AreEqual(2, oParser.GetRptItems().Count)
        Assert.AreEqual(2, oParser.GetPipeColors().color.Length)
        Assert.AreEqual(4, oParser.GetColMHSymbol().Count)
        Assert.AreEqual(2, oParser.GetColObsSymbol().Count)
        Assert.AreEqual(3, oParser.GetColEntrySymbol().Count)
        Assert.AreEqual(2, oParser.GetRehabCodes().Count)
        ' &HFF00 is an Integer literal; CLng makes the expected value a Long, the same type as
        ' Color.
        Assert.AreEqual(CLng(&HFF00), CType(oParser.GetColorDefinitions()("1"), TemplateColorDefinition).Color)
    End Sub

    <Test>
    Public Sub AddsAPickListItemAndWritesItIntoTheFile()
        ' StaticFieldEnum.Field is the mode every editing test opens the file with before calling
        ' CommitChanges.
        Dim oEditor As New TemplateParser(m_sPath, TemplateParser.StaticFieldEnum.Field)
        AddItem(oEditor, "s_material", "03", "Steel")
        oEditor.CommitChanges()

        ' A second parser reads the file again, which proves the item is on disk and not only in
        ' memory. The sample has two items, so Steel becomes the third.
        Dim colItems As Collection = New TemplateParser(m_sPath).GetField("s_material").Items
        Assert.AreEqual(3, colItems.Count)
        ' Collection items are taken 1-based by position here and by key elsewhere, as with "02".
        Assert.AreEqual("03", CType(colItems(3), AnItem).Key)
        Assert.AreEqual("Steel", CType(colItems(3), AnItem).value)
    End Sub

    <Test>
    Public Sub LooksUpGridsReportItemsCodesAndSymbols()
        Dim oParser As New TemplateParser(m_sPath)
        Dim oReport As New ClsReport
        oReport.RptType = 2

        ' The grid name is given in capitals and is still found. Fields(True) leaves out the
        ' hidden s_memo, so four of the five fields remain.
        Assert.AreEqual(4, oParser.GetGrid("GRID_S").Fields(True).Count)
        Assert.AreEqual("s_material", oParser.GetGrid("grid_s").Field(3).StaticData.FieldName)
        Assert.AreEqual("Section", oParser.GetRptItem(1, "L", 1, oReport).Caption)
        Assert.AreEqual("BAB", oParser.GetRehabCode("R1").Code)
        Assert.AreEqual("nodename", oParser.GetSymbolField("node"))
        ' TemplateName is the file name alone, without its folder.
        Assert.AreEqual(Path.GetFileName(m_sPath), oParser.TemplateName)
    End Sub

    ' Section readers

    <Test>
    Public Sub FieldReaderMapsStateBitsAndSplitsListItems()
        Dim oParser As New TemplateParser(m_sPath)

        With oParser.GetField("s_name")
            ' The state bits of s_name are expected to give centred alignment and required input;
            ' the other two fields show left and right alignment.
            Assert.AreEqual(TemplateStaticField.g_Alignment.PosCenter, .Alignment)
            Assert.IsTrue(.InputRequired)
            Assert.AreEqual(20, .MaxLength)
            Assert.AreEqual("Name of the section", .ToolTip)
        End With
        With oParser.GetField("s_material")
            Assert.AreEqual(TemplateStaticField.g_Alignment.PosLeft, .Alignment)
            Assert.IsFalse(.InputRequired)
            Assert.IsTrue(.ValueTransfer)
            Assert.AreEqual("01", CType(.Items(1), AnItem).Key)
            Assert.AreEqual("Clay", CType(.Items("02"), AnItem).value)
        End With
        With oParser.GetField("s_length")
            Assert.AreEqual(TemplateStaticField.g_Alignment.PosRight, .Alignment)
            Assert.AreEqual(TemplateStaticField.g_DataType.NumericDecimal, .DataType)
        End With
    End Sub

    <Test>
    Public Sub FieldLoaderReadsEachFieldUpToTheNextSection()
        Dim oEditor As New TemplateParser(m_sPath, TemplateParser.StaticFieldEnum.Field)

        Assert.AreEqual("Section name", oEditor.GetField("s_name").Header)
        Assert.AreEqual("Name of the section", oEditor.GetField("s_name").ToolTip)
        Assert.AreEqual("Clay", CType(oEditor.GetField("s_material").Items("02"), AnItem).value)
        ' the last field
        Assert.AreEqual("Length in m", oEditor.GetField("s_length").ToolTip)
        ' The raw value StateBits=66 stays in the text form, while the same bits also give right
        ' alignment and the decimal type.
        StringAssert.EndsWith("StateBits=66", oEditor.GetField("s_length").ToString)
        Assert.AreEqual(TemplateStaticField.g_Alignment.PosRight, oEditor.GetField("s_length").Alignment)
        Assert.AreEqual(TemplateStaticField.g_DataType.NumericDecimal, oEditor.GetField("s_length").DataType)
    End Sub

    <Test>
    Public Sub GridReaderTakesEditableAndVisibleFromBits()
        Dim oGrid As TemplateGrid = New TemplateParser(m_sPath).GetGrid("grid_s")

        ' And on Booleans evaluates both sides, and both must be true.
        Assert.IsTrue(oGrid.Field("s_name").Editable And oGrid.Field("s_name").Visible)
        Assert.IsFalse(oGrid.Field("s_status1").Editable)
        Assert.IsTrue(oGrid.Field("s_status1").Visible)
        Assert.IsFalse(oGrid.Field("s_memo").Visible)
        ' Hidden fields stay in the grid but are left out of Fields(True).
        Assert.IsFalse(oGrid.Fields(True).Contains("s_memo"))
        Assert.IsFalse(oGrid.FieldExists("s_none", False))
        ' A hidden field still gets its width.
        Assert.AreEqual("0.05", oGrid.Field("s_memo").FieldSize)
        ' A line without state bits links its whole field name, neither editable nor visible.
        oGrid = ParseLines("[Grid grid_x]", "F1=x_one;3", "F2=x_two", "").GetGrid("grid_x")
        ' Position 2 is the line that has no state bits.
        Assert.AreEqual("x_two", oGrid.Field(2).StaticData.FieldName)
        Assert.IsFalse(oGrid.Field(2).Editable Or oGrid.Field(2).Visible)
    End Sub

    <Test>
    Public Sub ColWidthsSkipStatusWidthsWhereAGridHasNoStatusColumnsAndCommonTrimsValues()
        ' Worked case: three fields but five widths. The two 0.027 widths sit where status columns
        ' would be and are skipped, so x_one, x_two and x_three get 0.1, 0.2 and 0.3. The Where
        ' value ends in two spaces.
        Dim oParser As TemplateParser = ParseLines("[Grid grid_x]", "F1=x_one;2", "F2=x_two;2", "F3=x_three;2", "", _
            "[ColWidths]", "grid_x=0.1;0.027;0.027;0.2;0.3", "", "[Common]", "Where=x_one > 0  ")

        Assert.AreEqual("0.1", oParser.GetGrid("grid_x").Field("x_one").FieldSize)
        Assert.AreEqual("0.2", oParser.GetGrid("grid_x").Field("x_two").FieldSize)
        Assert.AreEqual("0.3", oParser.GetGrid("grid_x").Field("x_three").FieldSize)
        ' The key is looked up as WHERE although the file writes Where, and the trailing spaces
        ' are gone.
        Assert.AreEqual("x_one > 0", oParser.GetCommon().Expression("WHERE").value)
    End Sub

    <Test>
    Public Sub RptItemReaderDecodesNameFontsAndWidth()
        Dim colItems As Collection = New TemplateParser(m_sPath).GetRptItems()

        With CType(colItems("P1_T2_L1"), RPTItem)
            ' The key P1_T2_L1 is expected to decode to page 1, tab 2, control 1 and control type
            ' L.
            Assert.AreEqual({1L, 2L, 1L}, {.PageNumber, .TabIndex, .ControlIndex})
            Assert.AreEqual("L", .ControlType)
            Assert.AreEqual("S_T", .DataTable)
            Assert.AreEqual(Windows.Forms.HorizontalAlignment.Center, .AlignmentCaption)
            Assert.IsTrue(.IsBoldCaption)
            Assert.AreEqual({10L, 255L}, {.FontSizeCaption, .FontColorCaption})
            Assert.AreEqual(Windows.Forms.HorizontalAlignment.Right, .AlignmentValue)
            Assert.IsTrue(.IsItalicValue)
            ' &H8000 is 32768; colours come out as Long.
            Assert.AreEqual({9L, CLng(&H8000)}, {.FontSizeValue, .FontColorValue})
            ' Width is a Single, hence the F suffix.
            Assert.AreEqual(0.15F, .Width)
            Assert.AreEqual(1L, .CTType)
            Assert.IsTrue(.Visible)
        End With
        With CType(colItems("P1_T2_I1"), RPTItem)
            Assert.AreEqual("logo.bmp", .LogoFilename)
            Assert.AreEqual(500L, .LogoPositionRight)
            Assert.AreEqual("Inspection report", .FreeText)
            ' The image item carries its logo file, its position and free text, and is not
            ' visible.
            Assert.IsFalse(.Visible)
        End With
    End Sub

    <Test>
    Public Sub PipeColorsReadHexAndDecimalCodes()
        Dim oColors As TemplateParser.structPipeColor = New TemplateParser(m_sPath).GetPipeColors()

        Assert.AreEqual("s_material", oColors.evaluateField)
        ' Both codes are expected as plain Long values, 255 and 65280, whatever notation the file
        ' uses.
        Assert.AreEqual(255L, oColors.color(0).colorCode)
        Assert.AreEqual("01", oColors.color(0).fieldValue)
        Assert.AreEqual(65280L, oColors.color(1).colorCode)
    End Sub

    <Test>
    Public Sub SymbolReadersGiveOneEntryPerText()
        Dim oParser As New TemplateParser(m_sPath)
        Dim sTexts As String = ""
        For Each oSymbol As TemplateParser.MHSymbol In oParser.GetColMHSymbol()
            ' Symbol and text are joined with no separator, and each entry ends in a space. The
            ' expected string therefore shows both order and count: four manhole entries, then
            ' three entry symbols.
            sTexts &= oSymbol.MHSymb & oSymbol.MHText & " "
        Next
        For Each oSymbol As TemplateParser.MHSymbol In oParser.GetColEntrySymbol()
            sTexts &= oSymbol.MHSymb & oSymbol.MHText & " "
        Next

        Assert.AreEqual("1A 1B 1C 2D 1L1 100X1 100X2 ", sTexts)
    End Sub

    <Test>
    Public Sub RehabReaderJoinsTheLinesOfOneKey()
        ' The code, colour and description of R2 come from separate lines of the same key and are
        ' expected in one object.
        Dim oCode As TemplateRehabCode = CType(New TemplateParser(m_sPath).GetRehabCodes()("R2"), TemplateRehabCode)

        Assert.AreEqual({"BAC", "0", "Renew"}, {oCode.Code, oCode.CodeColor, oCode.CodeDesc})
    End Sub

    <Test>
    Public Sub ClassColorReaderGoesOnPastBlankLines()
        Dim colClasses As Collection = New TemplateParser(m_sPath).GetColorDefinitions()

        With CType(colClasses("0"), TemplateColorDefinition)
            Assert.AreEqual("0", .Level)
            Assert.AreEqual("Class 0", .Caption)
            ' A text written over two lines is kept with a CRLF between them.
            Assert.AreEqual("Line1" & vbCrLf & "Line2", .TextA)
        End With
        ' Class 1, which comes after the blank lines, is still read.
        Assert.AreEqual("Good", CType(colClasses("1"), TemplateColorDefinition).TextB)
    End Sub

    ' Write-back

    <Test>
    Public Sub CommitChangesWritesEachFieldItsOwnItemsWithKeys()
        Dim oEditor As New TemplateParser(m_sPath, TemplateParser.StaticFieldEnum.Field)
        AddItem(oEditor, "s_material", "03", "Steel")
        ' s_length had no items before, so after the commit it must hold exactly one, keyed "5".
        AddItem(oEditor, "s_length", "5", "5.0")
        oEditor.CommitChanges()

        Dim oParser As New TemplateParser(m_sPath)
        Assert.AreEqual("03", CType(oParser.GetField("s_material").Items(3), AnItem).Key)
        Assert.AreEqual(1, oParser.GetField("s_length").Items.Count)
        Assert.AreEqual("5.0", CType(oParser.GetField("s_length").Items("5"), AnItem).value)
        ' The grid section must come through the rewrite unchanged, with five fields in their
        ' order.
        Assert.AreEqual(5, oParser.GetGrid("grid_s").Count)
        Assert.AreEqual("s_status1", oParser.GetGrid("grid_s").Field(2).StaticData.FieldName)
    End Sub

    <Test>
    Public Sub CommitChangesKeepsTheFileAttributes()
        Dim oEditor As New TemplateParser(m_sPath, TemplateParser.StaticFieldEnum.Field)
        AddItem(oEditor, "s_material", "03", "Steel")
        oEditor.CommitChanges()
        ' A normal file stays writable after a commit.
        Assert.IsFalse(File.GetAttributes(m_sPath).HasFlag(FileAttributes.ReadOnly))

        ' The file is made read-only before a second edit; the commit must still write the item
        ' and leave the flag set.
        File.SetAttributes(m_sPath, FileAttributes.ReadOnly)
        oEditor = New TemplateParser(m_sPath, TemplateParser.StaticFieldEnum.Field)
        AddItem(oEditor, "s_name", "A", "Main")
        oEditor.CommitChanges()
        Assert.IsTrue(File.GetAttributes(m_sPath).HasFlag(FileAttributes.ReadOnly))
        Assert.AreEqual("Main", CType(New TemplateParser(m_sPath).GetField("s_name").Items("A"), AnItem).value)
    End Sub

End Class
