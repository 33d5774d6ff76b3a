' Loads translation files from one directory into shared ClsLanguageContainer objects and tracks
' which one is current. The constructor fills a single two-way table of ISO culture names and
' uppercase country codes. It then lists every file in the directory as a container named after
' its file name, and parses each file into section headers and key/value fields. The shared
' methods look languages up by that name: setBestDefaultLanguage picks one from the thread culture
' through the table, and setLanguage switches by name. The list and table are Shared, so the state
' built by the first instance serves the whole process.
Imports System.IO

Public Class ClsLanguageReader


    ''' <summary>
    ''' Opened anew for each file in readLanguage and closed in its Finally block.
    ''' </summary>
    Private reader As StreamReader
    ''' <summary>
    ''' Directory scanned for language files, and also the base of each file's full path when it is
    ''' read.
    ''' </summary>
    Private directorie As String
    Private Shared theValvariaLanguage As String
    Private Shared theIsoLanguage As String
    Private Shared selectedLanguage As Boolean
    Private Shared CurrentLanguage As ClsLanguageContainer
    Private Shared isModified As Boolean
    ''' <summary>
    ''' Containers are kept in the order Directory.GetFiles returned their files; 50 is only the
    ''' starting capacity.
    ''' </summary>
    Private Shared ListOflanguges As New ArrayList(50)
    ''' <summary>
    ''' Holds both directions in one table: ISO names such as "fr-FR" map to codes such as "FRANCE",
    ''' and those codes map back. Keys compare case-sensitively.
    ''' </summary>
    Private Shared ConvertionTable As New Hashtable()


    ''' <summary>
    '''  Return True if the language is available
    ''' </summary>
    Friend Function isAvalaible(ByVal sValvariaLanguage As String) As Boolean

        ' The extension is dropped and the request uppercased, so "france" matches a container
        ' named "FRANCE.lng". With no match the loop ends and the function returns False.
        For Each oLanguage As ClsLanguageContainer In ListOflanguges
            If sValvariaLanguage.ToUpper.Equals(oLanguage.culture.Replace(".lng", "")) Then Return True
        Next

    End Function

    ''' <summary>
    '''  Return the list of the languages
    ''' </summary>
    Friend Shared Function getAllLanguageName() As System.Collections.Specialized.StringCollection
        Dim stringcollection As New System.Collections.Specialized.StringCollection

        ' Names come back exactly as stored from the file names, in list order.
        For Each onelanguage As ClsLanguageContainer In ListOflanguges
            stringcollection.Add(onelanguage.culture)
        Next
        Return stringcollection
    End Function

    ''' <summary>
    '''  Set the current Language
    ''' </summary>
    ''' <param name="language">The language.</param>
    Friend Shared Sub setLanguage(ByVal language As String)
        Dim oLanguage As ClsLanguageContainer = getLangauge(language)
        ' An unknown name leaves the current language unchanged and only warns.
        If Not oLanguage Is Nothing Then
            CurrentLanguage = oLanguage
        Else
            MessageBox.Show("Language not found", "ValvariaPDFViewer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If


    End Sub

    ''' <summary>
    '''  Get the current Language
    ''' </summary>
    ''' <value>The current language.</value>
    Friend Shared ReadOnly Property getCurrentLanguage() As ClsLanguageContainer
        Get
            ' Nothing until setLanguage or setBestDefaultLanguage has found a container.
            Return CurrentLanguage
        End Get

    End Property

    ''' <summary>
    '''  Gets or sets the iso language. example:fr-FR
    ''' </summary>
    ''' <value>The iso language.</value>
    Friend Shared Property IsoLanguage() As String
        Get
            Return theIsoLanguage
        End Get
        Set(ByVal Value As String)
            theIsoLanguage = Value
        End Set
    End Property

    ''' <summary>
    '''  Language selected
    ''' </summary>
    ''' <value>The is selected.</value>
    Friend Shared Property IsSelected() As Boolean
        Get
            Return selectedLanguage
        End Get
        Set(ByVal Value As Boolean)
            selectedLanguage = Value
        End Set
    End Property

    ''' <summary>
    '''  Get Iso from Valvaria or contrary
    ''' </summary>
    ''' <param name="valueIsoOrValvaria">Value iso or valvaria</param>
    ''' <returns>Iso or Valvaria</returns>
    Friend Shared Function getIsoOrValvaria(ByVal valueIsoOrValvaria As String) As String

        ' Because both directions share one table, "fr-FR" gives "FRANCE" and "FRANCE" gives
        ' "fr-FR". Keys are case-sensitive, so "fr-fr" gives "", while "" itself gives "Unknown".
        If ConvertionTable.Contains(valueIsoOrValvaria) Then
            Return ConvertionTable.Item(valueIsoOrValvaria)
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    '''  Set reading the best Default Language
    ''' </summary>
    Friend Shared Sub setBestDefaultLanguage()
        Dim theCultureInfo As Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Runs before the culture name is read, so a thread set to "tr-TR" is first switched to
        ' "de-DE" and resolves to GERMANY, not TURKEY.
        setModification()
        Dim cultureName As String = theCultureInfo.Name

        ' Hashtable.Item returns Nothing for a missing key, e.g. "en-GB", which then falls back to
        ' UK below.
        Dim ValueValvaria As String = ConvertionTable.Item(cultureName)

        If ValueValvaria Is Nothing Then ValueValvaria = "UK"

        CurrentLanguage = getLangauge(ValueValvaria)
        ' Reached when no container is named exactly the uppercased code, e.g. "UNKNOWN" for a
        ' culture with an empty name. If UK is also missing, CurrentLanguage stays Nothing.
        If CurrentLanguage Is Nothing Then
            MessageBox.Show("No language file has been found for " & ValueValvaria, "ValvariaViewer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            MessageBox.Show("The default language will be English ", "ValvariaPDFViewer", MessageBoxButtons.OK, MessageBoxIcon.Information)
            CurrentLanguage = getLangauge("UK")
        End If

    End Sub

    Private Shared Sub setModification()
        ' Only the current thread's culture is replaced, and isModified stays True once set, so
        ' Modified reports that the swap has happened.
        If Threading.Thread.CurrentThread.CurrentCulture.Name.Equals("tr-TR") Then
            System.Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            isModified = True
        End If
    End Sub

    Public Shared ReadOnly Property Modified() As Boolean
        Get
            Return isModified
        End Get
    End Property

    ''' <summary>
    ''' Return the oLanguage de type language container if contain true.
    ''' </summary>
    ''' <param name="culture">The culture.</param>
    ''' <returns>The Language Container</returns>
    Friend Shared Function getLangauge(ByVal culture As String) As ClsLanguageContainer
        ' Only the request is uppercased; each stored name is compared as is, extension included,
        ' and the first match in list order wins.
        culture = culture.ToUpper

        For Each oLanguage As ClsLanguageContainer In ListOflanguges
            If oLanguage.culture.Equals(culture) Then
                Return oLanguage
            End If

        Next

        Return Nothing
    End Function

    ''' <summary>
    '''  Initialize the hashtable from IsoCode to Valvaria
    ''' </summary>
    Private Shared Sub setIsoToValvariaTable()
        ' Several ISO names share one code; for example, all three simplified Chinese names map to
        ' CHINA_SIMP, so the reverse entries below cannot give back each of them.
        ConvertionTable.Add("", "Unknown")
        ConvertionTable.Add("fr-CH", "SUISSE_FR")
        ConvertionTable.Add("de-CH", "SUISSE_GE")
        ConvertionTable.Add("it-CH", "SUISSE_IT")
        ConvertionTable.Add("da-DK", "DENMARK")
        ConvertionTable.Add("en", "UK")
        ConvertionTable.Add("fr-FR", "FRANCE")
        ConvertionTable.Add("en-US", "USA")
        ConvertionTable.Add("de-DE", "GERMANY")
        ConvertionTable.Add("sv-SE", "SWEDEN")
        ConvertionTable.Add("nl-NL", "NETHERLAND")
        ConvertionTable.Add("en-AU", "AUSTRALIA")
        ConvertionTable.Add("zh-CHS", "CHINA_SIMP")
        ConvertionTable.Add("zh-CN", "CHINA_SIMP")
        ConvertionTable.Add("zh-SG", "CHINA_SIMP")
        ConvertionTable.Add("zh-CHT", "CHINA_TRAD")
        ConvertionTable.Add("zh-TW", "CHINA_TRAD")
        ConvertionTable.Add("zh-MO", "CHINA_TRAD")
        ConvertionTable.Add("zh-HK", "CHINA_TRAD")
        ConvertionTable.Add("tr-TR", "TURKEY")
        ConvertionTable.Add("es-ES", "SPAIN")
        ConvertionTable.Add("fr-BE", "BELGIUM_FR")
        ConvertionTable.Add("nl-BE", "BELGIUM_NL")
        ConvertionTable.Add("de-BE", "BELGIUM_GE")
        ConvertionTable.Add("en-CA", "CANADA_EN")
        ConvertionTable.Add("fr-CA", "CANADA_FR")
        ConvertionTable.Add("el-GR", "GREECE")
        ConvertionTable.Add("it-IT", "ITALY")
        ConvertionTable.Add("en-IE", "IRELAND")
        ConvertionTable.Add("de-AT", "AUSTRIA")
        ConvertionTable.Add("pl-PL", "POLAND")
        ConvertionTable.Add("pt-PT", "PORTUGAL")
        ConvertionTable.Add("nn-NO", "NORWAY")
    End Sub

    ''' <summary>
    '''  Initialize the hashtable from ValvariaCode to IsoCode
    ''' </summary>
    Private Shared Sub setValvariaToIsoTable()
        ' These keys are uppercase codes and the keys above are ISO names, so one fill of the
        ' shared table never adds the same key twice.
        ConvertionTable.Add("SUISSE_FR", "fr-CH")
        ConvertionTable.Add("SUISSE_GE", "de-CH")
        ConvertionTable.Add("SUISSE_IT", "it-CH")
        ConvertionTable.Add("DENMARK", "da-DK")
        ConvertionTable.Add("UK", "en")
        ConvertionTable.Add("FRANCE", "fr-FR")
        ConvertionTable.Add("USA", "en-US")
        ConvertionTable.Add("GERMANY", "de-DE")
        ConvertionTable.Add("SWEDEN", "sv-SE")
        ConvertionTable.Add("NETHERLAND", "nl-NL")
        ConvertionTable.Add("AUSTRALIA", "en-AU")
        ConvertionTable.Add("CHINA_SIMP", "zh-CHS")
        ConvertionTable.Add("CHINA_TRAD", "zh-CHT")
        ConvertionTable.Add("TURKEY", "tr-TR")
        ConvertionTable.Add("SPAIN", "es-ES")
        ConvertionTable.Add("PRC", "zh-CN")
        ConvertionTable.Add("SINGAPORE", "zh-SG")
        ConvertionTable.Add("TAIWAN", "zh-TW")
        ConvertionTable.Add("MACAU", "zh-MO")
        ConvertionTable.Add("HONG_KONG", "zh-HK")
        ConvertionTable.Add("BELGIUM_FR", "fr-BE")
        ConvertionTable.Add("BELGIUM_NL", "nl-BE")
        ConvertionTable.Add("BELGIUM_GE", "de-BE")
        ConvertionTable.Add("CANADA_EN", "en-CA")
        ConvertionTable.Add("CANADA_FR", "fr-CA")
        ConvertionTable.Add("GREECE", "el-GR")
        ConvertionTable.Add("ITALY", "it-IT")
        ConvertionTable.Add("IRELAND", "en-IE")
        ConvertionTable.Add("AUSTRIA", "de-AT")
        ConvertionTable.Add("POLAND", "pl-PL")
        ConvertionTable.Add("PORTUGAL", "pt-BR")
        ConvertionTable.Add("NORWAY", "nn-NO")
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ClsLanguageReader" /> class.
    ''' </summary>
    ''' <param name="directorie">The directorie.</param>
    Public Sub New(ByVal directorie As String)
        ' Both fills use Hashtable.Add, which throws ArgumentException for a key already present,
        ' so once the shared table is filled a further instance fails here. The language list is
        ' likewise only ever appended to.
        setIsoToValvariaTable()
        setValvariaToIsoTable()
        Me.directorie = directorie
        setLanguageFiles()

        ' A failing file is reported and skipped, so the remaining files still load.
        For Each oLanguage As ClsLanguageContainer In ListOflanguges
            Try
                readLanguage(oLanguage)
            Catch ex As Exception
                MessageBox.Show(ex.ToString())
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Set the name of all language file name
    ''' </summary>
    Friend Sub setLanguageFiles()
        Try
            ' Every file is taken, whatever its extension. A missing or unreadable directory is
            ' only logged and adds nothing.
            Dim languagefiles As String() = Directory.GetFiles(Me.directorie)

            For Each languagefile As String In languagefiles
                Dim oLanguage As New ClsLanguageContainer()
                ' Removing the directory prefix leaves the bare file name; for example,
                ' "Lang\FRANCE.lng" gives "FRANCE.lng" when directorie is "Lang".
                oLanguage.culture = languagefile.Replace(directorie & Path.DirectorySeparatorChar, "")
                ListOflanguges.Add(oLanguage)

            Next
        Catch ex As Exception
            Debug.WriteLine(ex.ToString())
        End Try
    End Sub


    ''' <summary>
    ''' Reads and Set the language values.
    ''' </summary>
    ''' <param name="lng">The language.</param>
    Private Sub readLanguage(ByRef lng As ClsLanguageContainer)
        Dim culture As String = lng.culture
        Dim line As String = ""
        Dim filename As String = Path.Combine(Me.directorie, lng.fileName)

        ' A missing file throws to the constructor, which shows the error and goes on with the
        ' next language.
        If Not File.Exists(filename) Then
            Dim ex As New System.IO.FileNotFoundException("Wrong path ! language file not found ! ")
            Throw ex
        End If

        reader = New StreamReader(filename, System.Text.Encoding.Default)

        Try
            ' Peek returns -1 at the end of the stream, so the loop stops after the last line,
            ' including one without a trailing newline.
            While reader.Peek <> -1
                line = reader.ReadLine()
                ' A header such as "[Main Form]" becomes "MainForm": the brackets and all spaces
                ' are removed before it is passed to setClass.
                If Left(line, 1) = "[" Then
                    line = line.Replace("[", "").Replace("]", "").Replace(" ", "")
                    lng.setClass(line)
                ElseIf Not (line.StartsWith(";")) And Not (line.Equals("")) Then
                    lng.setField(getLeftPart(line), getRightPart(line))
                End If

            End While

        Catch ex As Exception
            ' A parse error stops reading this file; fields set before it stay in the container.
            Debug.WriteLine((lng.fileName + ex.ToString + line + culture))
        Finally
            ' Closing in Finally releases the file whether parsing ended normally or not.
            reader.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Get the right part of a string
    ''' </summary>
    ''' <param name="str">The STR.</param>
    ''' <returns></returns>
    Private Function getRightPart(ByVal str As String) As String
        Dim value As String = ""
        ' Nothing is trimmed, so "key = value" gives " value" with its leading space.
        If Not str = "" And StrContains(str, "=") Then
            ' The value starts after the first "=", so "a=b=c" gives "b=c". When the first "="
            ' ends the line, the value is "", so "a=" gives "".
            If Not str.IndexOf("=") = str.Length - 1 Then
                value = str.Substring(str.IndexOf("=") + 1)
            End If
        End If

        Return value
    End Function

    ''' <summary>
    ''' Get the left part of a string
    ''' </summary>
    ''' <param name="str">The STR.</param>
    ''' <returns></returns>
    Private Function getLeftPart(ByVal str As String) As String
        Dim value As String = ""
        If Not str = "" And StrContains(str, "=") Then
            ' Takes the text before the first "=", untrimmed: "a=b=c" gives "a", "=b" gives "",
            ' and "key = value" gives "key ".
            value = str.Substring(0, str.IndexOf("="))
        End If

        Return value
    End Function

    Public Function StrContains(ByVal source As String, _
                             ByVal valueToSearch As String) As Boolean
        ' InStr returns the 1-based position, or 0 when absent; CompareMethod.Text makes the
        ' search case-insensitive.
        Return (InStr(source, valueToSearch, CompareMethod.Text) <> 0)
    End Function
End Class
