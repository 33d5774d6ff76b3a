' Loads every language file in one folder into shared containers and keeps one shared current
' language for the whole process. The constructor fills the two-way table of ISO and language
' names, makes a container for each file in the folder, then parses each file into sections and
' fields. A file that fails is reported and the rest still load. Afterwards setLanguage picks the
' current language by name, or setBestDefaultLanguage picks it from the thread culture, and
' getCurrentLanguage hands it to callers.
Option Strict On
Option Explicit On 

Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Threading

Friend Class clsLanguageReader

    ''' <summary>
    ''' Holds one container per file, in GetFiles order; 30 is only the starting capacity.
    ''' </summary>
    Private Shared ListOflanguges As New ArrayList(30)
    Private reader As StreamReader
    Private directorie As String
    ''' <summary>
    ''' Stays Nothing until setLanguage or setBestDefaultLanguage finds a matching container; the
    ''' constructor does not set it.
    ''' </summary>
    Private Shared CurrentLanguage As clsLanguagesContainer
    Private Shared theValvariaLanguage As String
    Private Shared theIsoLanguage As String
    Private Shared selectedLanguage As Boolean
    ''' <summary>
    ''' Holds both directions in one table: ISO names such as "fr-CH" map to language names such as
    ''' "SUISSE_FR", and those map back. The two key sets don't overlap, so one lookup serves either
    ''' direction.
    ''' </summary>
    Private Shared ConvertionTable As New Hashtable

    Friend Shared Function getAllLanguageName() As Specialized.StringCollection
        Dim res As New Specialized.StringCollection
        ' Returns names in file order, so an empty or missing folder gives an empty collection.
        For Each obj As clsLanguagesContainer In ListOflanguges
            res.Add(obj.culture)
        Next
        Return res
    End Function

    Friend Shared Sub setLanguage(ByVal language As String)
        ' A null argument throws NullReferenceException inside getLangauge.
        Dim lng As clsLanguagesContainer = getLangauge(language)
        If lng IsNot Nothing Then
            CurrentLanguage = lng
        Else
            MessageBox.Show("Language not found", "PelreLor", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Friend Shared ReadOnly Property getCurrentLanguage() As clsLanguagesContainer
        Get
            Return CurrentLanguage
        End Get
    End Property

    Friend Shared Property IsoLanguage() As String
        Get
            Return theIsoLanguage
        End Get
        Set(ByVal value As String)
            theIsoLanguage = value
        End Set
    End Property


    Friend Shared Property IsSelected() As Boolean
        Get
            Return selectedLanguage
        End Get
        Set(ByVal value As Boolean)
            selectedLanguage = value
        End Set
    End Property

    ''' <summary>
    ''' Converts in whichever direction the argument belongs. For example, "de-CH" gives
    ''' "SUISSE_GE", "SUISSE_GE" gives "de-CH", and a value in neither set gives "".
    ''' </summary>
    Friend Shared Function getIsoOrValvaria(ByVal valueIsoOrValvaria As String) As String
        If ConvertionTable.Contains(valueIsoOrValvaria) Then
            Return CStr(ConvertionTable.Item(valueIsoOrValvaria))
        End If
        Return ""
    End Function


    Friend Shared Sub setBestDefaultLanguage()
        Dim bestLng As String

        Dim lng As CultureInfo = Thread.CurrentThread.CurrentCulture
        Dim isoLng As String = lng.Name
        ' A missing key makes Hashtable return Nothing, which CStr keeps as Nothing, so the check
        ' below applies. For example, culture "en-GB" is absent and falls back to "UK", while
        ' "de-CH" maps to "SUISSE_GE".
        bestLng = CStr(ConvertionTable.Item(isoLng))
        If bestLng Is Nothing Then
            bestLng = "UK"
        End If

        Dim theCurrentLanguage As clsLanguagesContainer = getLangauge(bestLng)
        CurrentLanguage = theCurrentLanguage
        ' When no file exists for the mapped name, the code warns and tries "UK". If there is no
        ' UK file either, CurrentLanguage stays Nothing.
        If CurrentLanguage Is Nothing Then
            MessageBox.Show("No language file has been found for " + bestLng, "PelreLor", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            MessageBox.Show("The default language will be English ", "PelreLor", MessageBoxButtons.OK, MessageBoxIcon.Information)
            CurrentLanguage = getLangauge("UK")
        End If
    End Sub


    Friend Shared Function getLangauge(ByVal culture As String) As clsLanguagesContainer
        ' Only the argument is uppercased, and names from files are compared case-sensitively. A
        ' file "uk_ValvaRiaViewer.lng" gives "uk" and never matches.
        culture = culture.ToUpper
        ' Linear search in which the first container in file order wins. Files differing only by
        ' spaces, such as "U K_…" and "UK_…", both give "UK".
        For Each lng As clsLanguagesContainer In ListOflanguges
            If lng.culture.Equals(culture) Then Return lng
        Next
        Return Nothing
    End Function

    Private Shared Sub setIsoToValvariaTable()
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
        ConvertionTable.Add("zh-CHT", "CHINA_TRAD")
        ConvertionTable.Add("tr-TR", "TURKEY")
        ConvertionTable.Add("es-ES", "SPAIN")
        ConvertionTable.Add("fr-BE", "BELGIUM_FR")
        ConvertionTable.Add("nl-BE", "BELGIUM_NL")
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

    Private Shared Sub setValvariaToIsoTable()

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

        ConvertionTable.Add("BELGIUM_FR", "fr-BE")
        ConvertionTable.Add("BELGIUM_NL", "nl-BE")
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
    Public Sub New(ByVal directorie As String)
        ' Must run only once per process. Hashtable.Add throws ArgumentException on a key already
        ' in the shared table, and setLanguageFiles appends to the shared list.
        setIsoToValvariaTable()
        setValvariaToIsoTable()
        Me.directorie = directorie
        setLanguageFiles()

        For Each lng As clsLanguagesContainer In ListOflanguges
            Try
                ' A failing file is reported, but its container stays in the list with whatever
                ' sections were read before the error.
                readLanguage(lng)
            Catch ex As Exception
                MessageBox.Show(ex.ToString)
            End Try

        Next
    End Sub

    Friend Sub setLanguageFiles()
        Dim res() As String
        Dim lng As clsLanguagesContainer

        Try                      'Pour chaque fichier
            ' Every file in the folder counts as a language. A missing folder leaves the list
            ' empty and the error is shown.
            res = Directory.GetFiles(Me.directorie)
            For Each path As String In res
                lng = New clsLanguagesContainer
                ' GetFiles returns the folder as passed plus the separator plus the file name. For
                ' example, "C:\Lng\UK_ValvaRiaViewer.lng" becomes "UK_ValvaRiaViewer.lng". A folder
                ' passed with a trailing separator is not stripped.
                lng.culture = path.Replace(Me.directorie & IO.Path.DirectorySeparatorChar, "")
                ListOflanguges.Add(lng)
            Next
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try
    End Sub

    Private Sub readLanguage(ByRef lng As clsLanguagesContainer)
        Dim theClass As String = lng.culture
        Dim lngPath As String
        Dim line As String = ""
        ' fileName holds the name the culture setter received, so this rebuilds the full path.
        lngPath = Path.Combine(directorie, lng.fileName)

        ' A file removed between listing and reading ends up here, and the exception reaches the
        ' constructor's loop.
        If Not File.Exists(lngPath) Then
            Dim ex As New FileNotFoundException("Wrong path ! language file not found ! ")
            Throw ex
        End If

        reader = New StreamReader(lngPath, Encoding.Default)
        Try
            While (reader.Peek() <> -1)
                line = reader.ReadLine()
                ' "[Main Form]" starts section "MainForm", since brackets and spaces are removed.
                ' A field before any section, or a repeated field, throws; the exception goes
                ' to the caller and the rest of the file is skipped.
                If Left(line, 1) = "[" Then
                    line = line.Replace("[", "").Replace("]", "").Replace(" ", "")
                    lng.setClass(line)
                ElseIf Not line.StartsWith(";") And Not line.Equals("") Then
                    lng.setField(getLeftPart(line), getRightPart(line))
                End If
            End While
        Finally
            ' The reader is closed even when setField throws partway through the file.
            reader.Close()
        End Try

    End Sub

    ''' <summary>
    ''' The value is the text after the first "=". "Title=A=B" gives "A=B", and "Title=A=" gives "A=";
    ''' "Title=" gives "".
    ''' </summary>
    Private Function getRightPart(ByVal str As String) As String
        Dim res As String = ""
        If Not str = "" And str.Contains("=") Then
            If Not str.IndexOf("=") = str.Length - 1 Then
                res = str.Substring(str.IndexOf("=") + 1)
            End If
        End If
        Return res
    End Function

    ''' <summary>
    ''' Keeps the text before the first "=" untrimmed. "Title = A" gives field "Title " with a
    ''' trailing space and value " A".
    ''' </summary>
    Private Function getLeftPart(ByVal str As String) As String
        Dim res As String = ""
        If Not str = "" And str.Contains("=") Then
            res = str.Substring(0, str.IndexOf("="))
        End If
        Return res
    End Function

End Class
