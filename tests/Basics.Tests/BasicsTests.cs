/*
 * NUnit tests for the TORLATIX.Basics library: INI settings, debug output, language files, file
 * search and the Win32 helpers. The Setup fixture runs once before every fixture in the namespace.
 * It creates a fresh temporary folder with a DebugSettings.ini and makes that folder the library's
 * global application path. The other fixtures read and write their files below that folder through
 * Setup.Dir and Setup.NewDir. The window tests show real forms, and two tests start external
 * programs, so the suite needs a desktop session.
 */
using System;
using System.IO;
using System.Windows.Forms;
using NUnit.Framework;
using TORLATIX.Basics;
using TORLATIX.DebugUtilities;

namespace Basics.Tests {
  // The library reads DebugSettings.ini once, at its first debug call: point it at a file of the tests first.
  [SetUpFixture]
  public class Setup {
    /// <summary>
    /// Root folder for every file the tests write, set in Start; Dir is still null before the
    /// one-time setup has run.
    /// </summary>
    public static string Dir;

    [OneTimeSetUp]
    public void Start() {
      // A GUID in the folder name keeps parallel or repeated runs from sharing or overwriting each
      // other's files.
      Dir = Path.Combine(Path.GetTempPath(), "BasicsTests" + Guid.NewGuid().ToString("N"));
      Directory.CreateDirectory(Dir);
      // Flags are off for the debugger log. ModuleFlags holds the two entries that
      // ModuleFlagsComeFromDebugSettings reads back: TestModule and TestModule_Cls.
      File.WriteAllText(Path.Combine(Dir, "DebugSettings.ini"),
        "[Global]\r\nSendToDebuggerLog=0\r\nOutputLevel=1\r\n[ModuleFlags]\r\nTestModule=0x46\r\nTestModule_Cls=1\r\n");
      // The first argument becomes the base path for documents opened by name only, as
      // DocumentsOpenBelowTheGlobalApplicationPath expects.
      TORLATIXSettings.SetGlobalParameters(Dir, "", false);
    }

    [OneTimeTearDown]
    public void End() {
      // Clears the global path before the folder is deleted, so no later use of the library points
      // into a folder that is gone.
      TORLATIXSettings.SetGlobalParameters("", "", false);
      Directory.Delete(Dir, true);
    }

    /// <summary>
    /// Returns a subfolder of Dir. CreateDirectory does nothing if the folder exists, so a fixed
    /// name like "form" used twice shares one folder.
    /// </summary>
    public static string NewDir(string name) {
      string s = Path.Combine(Dir, name);
      Directory.CreateDirectory(s);
      return s;
    }
  }

  [TestFixture]
  public class SettingsTests {
    [Test]
    public void TypedValuesAreWrittenAndReadBack() {
      // Arguments are the base folder, a subfolder "typed" and the document name, giving
      // Dir/typed/App.ini, as the last assert checks.
      TORLATIXSettings set = new TORLATIXSettings(Setup.Dir, "typed", "App");
      Assert.That(set.CreateDocument(), Is.True);
      set.WriteSetting("View", "Title", "My title");
      set.WriteSetting("View", "Count", 42);
      set.WriteSetting("View", "Visible", true);
      set.WriteSetting("View", "Zoom", 1.25);
      // Written in hex but read back as decimal: 0x1F is 16 + 15 = 31, both as int and through the
      // generic uint overload.
      set.WriteSettingHexInt("View", "Mask", 0x1F);

      TORLATIXSettings read = new TORLATIXSettings(Setup.Dir, "typed", "App");
      Assert.That(read.GetSettingString("View", "Title", ""), Is.EqualTo("My title"));
      Assert.That(read.GetSettingInt("View", "Count", 0), Is.EqualTo(42));
      Assert.That(read.GetSettingBool("View", "Visible", false), Is.True);
      Assert.That(read.GetSettingFloat("View", "Zoom", 0), Is.EqualTo(1.25));
      Assert.That(read.GetSettingInt("View", "Mask", 0), Is.EqualTo(31));
      Assert.That(read.GetSetting("View", "Mask", 0u), Is.EqualTo(31u));
      // A key that was never written returns the caller's default, here 7.
      Assert.That(read.GetSettingInt("View", "Missing", 7), Is.EqualTo(7));
      // Strings are stored in double quotes in the file, as this check on the raw text expects.
      Assert.That(File.ReadAllText(Path.Combine(Setup.Dir, "typed", "App.ini")), Does.Contain("Title=\"My title\""));
    }

    [Test]
    public void SectionsAndKeysIgnoreCaseAndWritesReplaceInPlace() {
      TORLATIXSettings set = new TORLATIXSettings(Setup.Dir, "", "Case");
      set.WriteSetting("Section", "Key", 1);
      set.WriteSetting("Other", "Key", 3);
      // The third write uses other letter case for the same section and key, so it must overwrite
      // Key=1 rather than add a new section.
      set.WriteSetting("SECTION", "KEY", 2);
      Assert.That(set.GetSettingInt("section", "key", 0), Is.EqualTo(2));
      Assert.That(set.GetSettingInt("other", "KEY", 0), Is.EqualTo(3));
      // The raw file keeps the case of the first write and the order of the sections. Removing
      // "\r" makes the comparison independent of the line endings used.
      Assert.That(File.ReadAllText(set.DocumentPath).Replace("\r", ""), Is.EqualTo("[Section]\nKey=2\n[Other]\nKey=3\n"));
    }

    [Test]
    public void StoredTextIsTrimmedUnquotedAndCutAt255Characters() {
      string path = Path.Combine(Setup.Dir, "Text.ini");
      // The file is written by hand to cover parsing cases the writer never produces: blanks
      // around key and value, nested quotes, an empty value, an over-long value, a word, a comma
      // decimal and a commented-out key.
      File.WriteAllText(path, "[A]\r\n  Spaced  =  value with blanks  \r\nQuoted=\"say \"hi\"\"\r\nEmpty=\r\nLong=" +
                              new string('x', 300) + "\r\nWord=true\r\nComma=2,5\r\n; Hidden=1\r\n");
      TORLATIXSettings set = new TORLATIXSettings(Setup.Dir, "", "Text");
      Assert.That(set.GetSettingString("A", "Spaced", "d"), Is.EqualTo("value with blanks"));
      // The stored text is "say "hi"", and the expected result keeps only say "hi, so the value is
      // expected to lose more than its outer pair of quotes.
      Assert.That(set.GetSettingString("A", "Quoted", "d"), Is.EqualTo("say \"hi"));
      Assert.That(set.GetSettingString("A", "Empty", "d"), Is.EqualTo(""), "a present empty key is not the default");
      // 300 characters are stored; reads are expected to stop at 255.
      Assert.That(set.GetSettingString("A", "Long", "d").Length, Is.EqualTo(255));
      Assert.That(set.GetSettingBool("A", "Word", false), Is.False, "only numbers are bools");
      Assert.That(set.GetSettingFloat("A", "Comma", 0), Is.EqualTo(2.5), "either decimal separator is read");
      Assert.That(set.GetSettingInt("A", "Hidden", 9), Is.EqualTo(9), "comment lines hold no keys");
    }

    [Test]
    public void NonAsciiTextIsReadBackAsWritten() {
      TORLATIXSettings set = new TORLATIXSettings(Setup.Dir, "", "Umlaut");
      set.WriteSetting("Ort", "Stadt", "Köln-Süd");
      Assert.That(set.GetSettingString("Ort", "Stadt", ""), Is.EqualTo("Köln-Süd"));
      Assert.That(set.GetSetting("Ort", "Stadt", ""), Is.EqualTo("Köln-Süd"));
      // A file written directly as UTF-8, with no write through the library, must read back the
      // same way as text the library wrote itself.
      File.WriteAllText(Path.Combine(Setup.Dir, "Hand.ini"), "[Ort]\r\nStadt=Hauptstraße 5\r\n");
      Assert.That(new TORLATIXSettings(Setup.Dir, "", "Hand").GetSettingString("Ort", "Stadt", ""), Is.EqualTo("Hauptstraße 5"));
    }

    [Test]
    public void WithoutDocumentReadsGiveDefaultsAndWritesAreIgnored() {
      // The parameterless constructor has no document path, so the write below is expected to do
      // nothing and reading gives the default 5.
      TORLATIXSettings none = new TORLATIXSettings();
      none.WriteSetting("A", "B", 1);
      Assert.That(none.GetSettingInt("A", "B", 5), Is.EqualTo(5));
      Assert.That(none.CreateDocument(), Is.False);

      // Neither the folder "nofolder" nor the file exists yet; reads fall back to defaults until
      // the first write.
      TORLATIXSettings missing = new TORLATIXSettings(Setup.Dir, "nofolder", "NoFile");
      Assert.That(missing.DocumentExists, Is.False);
      Assert.That(missing.GetSettingString("A", "B", "default"), Is.EqualTo("default"));
      Assert.That(missing.GetSetting("A", "B", 3.5), Is.EqualTo(3.5));
      missing.WriteSetting("A", "B", "now");
      Assert.That(missing.GetSettingString("A", "B", "default"), Is.EqualTo("now"), "the first write creates folder and file");
    }

    [Test]
    public void DocumentsOpenBelowTheGlobalApplicationPath() {
      // With only a name, the document is opened directly in the global path set in Setup.Start,
      // not in a subfolder.
      TORLATIXSettings set = new TORLATIXSettings("Global");
      Assert.That(set.DocumentPath, Is.EqualTo(Path.Combine(Setup.Dir, "Global.ini")));
      set.WriteSetting("G", "K", 1);
      Assert.That(File.Exists(Path.Combine(Setup.Dir, "Global.ini")), Is.True);
    }
  }

  [TestFixture]
  public class DebugOutputTests {
    /// <summary>
    /// Reads the log file in the temp folder that the test treats as what the debug monitor
    /// received. A missing file gives "", so the Contain asserts fail and the Not.Contain asserts
    /// pass.
    /// </summary>
    static string Monitor() {
      string log = Path.Combine(Path.GetTempPath(), "MLMailSlotDataToDebug.log");
      return File.Exists(log) ? File.ReadAllText(log) : "";
    }

    [Test]
    public void MessagesReachTheMonitorFilteredByType() {
      // The log lives in the shared temp folder and can hold lines from earlier runs; a fresh id
      // makes each expected line unique to this run.
      string id = Guid.NewGuid().ToString("N");
      DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.Error, "Cls", "Proc", "error " + id);
      // Checks that non-ASCII text reaches the log unchanged.
      DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.Error, "Cls", "Proc", "Größe " + id);
      DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.Info, "Cls", "Proc", "info " + id, 0);
      DebugOutput.WriteTCMessage(DebugOutput.DebMsgTypes.Exception, DebugOutput.DebMsgClasses.System, "Cls", "Proc", "exception " + id, 2);
      DebugOutput.WriteTCMessage(DebugOutput.DebMsgTypes.DebugInfo, DebugOutput.DebMsgClasses.System, "Cls", "Proc", "debug " + id, 0);
      string log = Monitor();
      // The exact prefixes expected in the log are taken as given and are not interpreted here.
      Assert.That(log, Does.Contain("Cls.Proc(): LT03, Error: error " + id));
      Assert.That(log, Does.Contain("Cls.Proc(): LT03, Error: Größe " + id));
      // The message written with a last argument of 2 is expected with two leading spaces before
      // the class name.
      Assert.That(log, Does.Contain("  Cls.Proc(): LT04 ***, Exception: exception " + id));
      // Info and DebugInfo messages written through WriteTypedMessage and WriteTCMessage are
      // expected to be filtered out under the OutputLevel set in Setup.
      Assert.That(log, Does.Not.Contain("info " + id));
      Assert.That(log, Does.Not.Contain("debug " + id));
    }

    [Test]
    public void ModuleFlagsComeFromDebugSettingsAndModuleMessagesPassTheTypeFilter() {
      // With true the value of TestModule is returned. With false it is the TestModule_Cls entry,
      // and the name lookup ignores case. An unlisted module gives 0.
      Assert.That(DebugOutput.GetModuleFlags("TestModule", true), Is.EqualTo(0x46u));
      Assert.That(DebugOutput.GetModuleFlags("testmodule", false), Is.EqualTo(1u));
      Assert.That(DebugOutput.GetModuleFlags("OtherModule", true), Is.EqualTo(0u));
      string id = Guid.NewGuid().ToString("N");
      // Unlike the DebugInfo message above, this one goes through the module path and is expected
      // to appear in the log.
      DebugOutput.WriteModuleMessage(DebugOutput.DebMsgTypes.DebugInfo, DebugOutput.DebMsgClasses.Languages, "Cls", "Proc", "module " + id, 0);
      Assert.That(Monitor(), Does.Contain("LT06, DebugInfo: module " + id));
    }
  }

  [TestFixture]
  public class LanguageTests {
    /// <summary>
    /// Holds the cases for form translation: the form caption under its own name, a quoted value,
    /// an empty value, a {BR} line break, and dotted keys for a control inside a panel and for
    /// nested menu items. It also has a placeholder message and a value that itself contains '='.
    /// </summary>
    const string Uk = "[frmTest]\r\nfrmTest=Test window\r\nbtnOk=\"OK\"\r\nbtnCancel=\r\npanel1.lblName=First{BR}Second\r\n" +
                      "menu.mnuFile=File\r\nmenu.mnuFile.mnuOpen=Open\r\n[Messages]\r\nFileOf=File {1} of {2}\r\nEq=a=b\r\n";

    // the three layouts: <LNG>_<App>.lng, <LNG>/<LNG>_<App>.lng, and for ValvaRia8 <LNG>/<LNG>.lng
    [TestCase("", "{0}_{1}.lng", "App")]
    [TestCase("other", "{0}/{0}_{1}.lng", "App")]
    [TestCase("valvaria", "{0}/{0}.lng", "ValvaRia8")]
    public void LanguagesOfEachLayoutAreListedAndLoaded(string sub, string layout, string app) {
      // Each test case gets its own folder, so the listed languages come only from the two files
      // written here.
      string dir = Setup.NewDir("lng" + sub + Guid.NewGuid().ToString("N"));
      foreach (string lng in new[] { "UK", "GERMANY" }) {
        // The layout is filled with language and application name; for example "{0}/{0}_{1}.lng"
        // with GERMANY and App gives GERMANY/GERMANY_App.lng.
        string file = Path.Combine(dir, string.Format(layout, lng, app));
        Directory.CreateDirectory(Path.GetDirectoryName(file));
        File.WriteAllText(file, "[Messages]\r\nHello=" + lng + "\r\n");
      }
      TORLATIXLanguage lang = new TORLATIXLanguage(dir, app);
      Assert.That(Array.ConvertAll(lang.GetAvailableLanguages(), l => l.sValvaRiaName), Is.EquivalentTo(new[] { "UK", "GERMANY" }));
      TORLATIXLanguage.eLanguages changed = TORLATIXLanguage.eLanguages.lng_None;
      // Records the language passed to the event, so the test can check that a successful switch
      // raises it with the new value.
      lang.LanguageChange += l => changed = l;
      Assert.That(lang.SetNewLanguage(TORLATIXLanguage.eLanguages.lngGERMANY), Is.True);
      Assert.That(changed, Is.EqualTo(TORLATIXLanguage.eLanguages.lngGERMANY));
      Assert.That(lang.Translate("Messages", "Hello", "?"), Is.EqualTo("GERMANY"));
      // No FRANCE file exists, so switching fails and the current language must remain GERMANY.
      Assert.That(lang.SetNewLanguage(TORLATIXLanguage.eLanguages.lngFRANCE), Is.False);
      Assert.That(lang.GetCurrentLanguage(), Is.EqualTo(TORLATIXLanguage.eLanguages.lngGERMANY));
    }

    [Test]
    public void StringsAndAFormAreTranslated() {
      string dir = Setup.NewDir("form");
      File.WriteAllText(Path.Combine(dir, "UK_App.lng"), Uk);
      TORLATIXLanguage lang = new TORLATIXLanguage(dir, "App");
      Assert.That(lang.SetNewLanguage(TORLATIXLanguage.eLanguages.lngUK), Is.True);
      // {1} and {2} are replaced by the arguments in order, giving "File 3 of 7".
      Assert.That(lang.Translate("Messages", "FileOf", "?", 3, 7), Is.EqualTo("File 3 of 7"));
      // The key is split at the first '=', so the value keeps the second one: "a=b".
      Assert.That(lang.Translate("Messages", "Eq", "?"), Is.EqualTo("a=b"));
      Assert.That(lang.Translate("Messages", "Missing", "default"), Is.EqualTo("default"));
      Assert.That(lang.GetISOLanguage(TORLATIXLanguage.eLanguages.lngUK), Is.EqualTo("en-GB"));
      // The result is compared after passing it through CultureInfo, so it only has to name the
      // culture ro-RO and may differ in letter case.
      Assert.That(new System.Globalization.CultureInfo(lang.GetISOLanguage(TORLATIXLanguage.eLanguages.lngROMANIA)).Name, Is.EqualTo("ro-RO"));

      Form frm = new Form { Name = "frmTest", Text = "designer" };
      Panel panel = new Panel { Name = "panel1" };
      Label lbl = new Label { Name = "lblName" };
      panel.Controls.Add(lbl);
      Button ok = new Button { Name = "btnOk" }, cancel = new Button { Name = "btnCancel", Text = "Cancel" };
      MenuStrip menu = new MenuStrip { Name = "menu" };
      ToolStripMenuItem file = new ToolStripMenuItem { Name = "mnuFile" }, open = new ToolStripMenuItem { Name = "mnuOpen" };
      file.DropDownItems.Add(open);
      menu.Items.Add(file);
      frm.Controls.AddRange(new Control[] { panel, ok, cancel, menu });
      // Keys in the form's section are matched through the control tree: lblName through panel1,
      // and mnuOpen through menu and mnuFile.
      lang.TranslateForm(frm);
      Assert.That(frm.Text, Is.EqualTo("Test window"));
      Assert.That(ok.Text, Is.EqualTo("OK"));
      Assert.That(cancel.Text, Is.EqualTo("Cancel"), "an empty translation keeps the designer text");
      Assert.That(lbl.Text, Is.EqualTo("First" + Environment.NewLine + "Second"));
      Assert.That(file.Text, Is.EqualTo("File"));
      Assert.That(open.Text, Is.EqualTo("Open"));
    }
    [Test]
    public void AnAnsiFileWithoutByteOrderMarkIsReadInTheAnsiCodePage() {
      string dir = Setup.NewDir("ansi");
      // Written in code page 1252 without a byte order mark, so the umlauts are single bytes that
      // are not valid UTF-8 and must be read in the ANSI code page.
      File.WriteAllText(Path.Combine(dir, "GERMANY_App.lng"), "[frmTest]\r\nfrmTest=Größe\r\nbtnOk=Übernehmen\r\n",
                        System.Text.Encoding.GetEncoding(1252));
      TORLATIXLanguage lang = new TORLATIXLanguage(dir, "App");
      Assert.That(lang.SetNewLanguage(TORLATIXLanguage.eLanguages.lngGERMANY), Is.True);
      Form frm = new Form { Name = "frmTest" };
      Button ok = new Button { Name = "btnOk" };
      frm.Controls.Add(ok);
      lang.TranslateForm(frm);
      Assert.That(frm.Text, Is.EqualTo("Größe"));
      Assert.That(ok.Text, Is.EqualTo("Übernehmen"));
    }
  }

  [TestFixture]
  public class SearchFileTests {
    [Test]
    public void FoldersAreSearchedInFlagOrder() {
      string root = Setup.NewDir("search"), extra = Path.Combine(root, "extra"), asm = Path.Combine(root, "asm");
      // Listed in the search order the test expects under AllLocal: the extra folder, its "sub",
      // the application folder, then its "sub".
      string[] places = { extra, Path.Combine(extra, "sub"), asm, Path.Combine(asm, "sub") };
      foreach (string p in places) {
        Directory.CreateDirectory(p);
        File.WriteAllText(Path.Combine(p, "f.dat"), "");
      }
      string found;
      // Each pass deletes the copy just found, so the next call must return the next folder in the
      // list; after four passes no copy is left.
      for (int i = 0; i < places.Length; i++) {
        Assert.That(TORLATIXBasics.SearchFile("f.dat", extra, asm, "sub", TORLATIXBasics.eBASearchFlags.AllLocal, out found), Is.True);
        Assert.That(found, Is.EqualTo(places[i]));
        File.Delete(Path.Combine(places[i], "f.dat"));
      }
      Assert.That(TORLATIXBasics.SearchFile("f.dat", extra, asm, "sub", TORLATIXBasics.eBASearchFlags.AllLocal, out found), Is.False);
      // Even on a miss, the out parameter is expected to be set to a non-null value.
      Assert.That(found, Is.Not.Null);
    }

    [Test]
    public void SubFoldersAreSearchedLastAndOnlyBelowTheApplicationWhenAsked() {
      string root = Setup.NewDir("deep"), extra = Path.Combine(root, "extra"), asm = Path.Combine(root, "asm");
      Directory.CreateDirectory(Path.Combine(extra, "a", "b"));
      Directory.CreateDirectory(Path.Combine(asm, "c", "d"));
      File.WriteAllText(Path.Combine(extra, "a", "b", "g.dat"), "");
      File.WriteAllText(Path.Combine(asm, "c", "d", "g.dat"), "");
      const TORLATIXBasics.eBASearchFlags flags = TORLATIXBasics.eBASearchFlags.SearchBelowAppPath | TORLATIXBasics.eBASearchFlags.SearchAppDir |
                                                  TORLATIXBasics.eBASearchFlags.SearchSubDirs;
      string found;
      // The only copies are two levels below the folders and the sub folder "x" does not exist, so
      // searching only the application folder finds nothing.
      Assert.That(TORLATIXBasics.SearchFile("g.dat", extra, asm, "x", TORLATIXBasics.eBASearchFlags.SearchAppDir, out found), Is.False);
      Assert.That(TORLATIXBasics.SearchFile("g.dat", extra, asm, "x", flags, out found), Is.True);
      Assert.That(found, Is.EqualTo(Path.Combine(extra, "a", "b")));
      // SubDirsOnlyOnApp limits the sub-folder search to the application folder, so the copy under
      // extra/a/b is skipped and asm/c/d is found instead.
      Assert.That(TORLATIXBasics.SearchFile("g.dat", extra, asm, "x", flags | TORLATIXBasics.eBASearchFlags.SubDirsOnlyOnApp, out found), Is.True);
      Assert.That(found, Is.EqualTo(Path.Combine(asm, "c", "d")));
      File.WriteAllText(Path.Combine(asm, "g.dat"), "");
      Assert.That(TORLATIXBasics.SearchFile("g.dat", extra, asm, "x", flags, out found), Is.True);
      Assert.That(found, Is.EqualTo(asm), "a direct hit comes before the sub folders");
    }
  }

  [TestFixture]
  public class DefsAndWin32Tests {
    [Test]
    public void DecimalSeparatorProgramNameAndPaths() {
      string sep = TORLATIXBasics.GetDecimalSeperator();
      Assert.That(TORLATIXBasics.ReplaceDecimalSeparator("1,5"), Is.EqualTo("1" + sep + "5"));
      Assert.That(TORLATIXBasics.ReplaceDecimalSeparator("1.5"), Is.EqualTo("1" + sep + "5"));
      Assert.That(TORLATIXDefs.RunningAppName, Does.Not.StartWith("unknown").And.Not.Contain("."));
      Assert.That(TORLATIXDefs.AppDataPathMiscSettings, Is.EqualTo(Path.Combine("TORLATIX", "Misc", "ini")));
    }

    [Test]
    public void IniStringAndComTestObject() {
      string path = Path.Combine(Setup.Dir, "Win32.ini");
      File.WriteAllText(path, "[S]\r\nK=value\r\n");
      Assert.That(Win32.GetINIString(path, "s", "k", "def"), Is.EqualTo("value"));
      Assert.That(Win32.GetINIString(path, "S", "None", "def"), Is.EqualTo("def"));
      ICOMInteropTest com = new clsCOMInteropTest();
      Assert.That(File.Exists(com.GetAppPathAndName()), Is.True);
      int major, minor, rev;
      com.GetAppVersion(out major, out minor, out rev);
      // The build number is passed as 0, so this compares major, minor and revision with an
      // assembly version whose build part is expected to be 0.
      Assert.That(new Version(major, minor, 0, rev), Is.EqualTo(typeof(TORLATIXBasics).Assembly.GetName().Version));
    }

    [Test]
    public void WindowHelpersFindAndSizeAShownForm() {
      string title = "Helper test " + Guid.NewGuid().ToString("N");
      using (Form frm = new Form { Text = title }) {
        frm.Show();
        // Polls up to 20 times at 50 ms, about one second, so the window can be created and titled
        // before the checks run.
        for (int i = 0; i < 20 && Win32.GetWindowText(frm.Handle) != title; i++) {
          Application.DoEvents();
          System.Threading.Thread.Sleep(50);
        }
        Assert.That(Win32.GetWindowText(frm.Handle), Is.EqualTo(title));
        // Searching from the form's own handle is expected to return that same handle when the
        // title matches.
        Assert.That(Win32.FindWindowWithTitle(frm.Handle, title), Is.EqualTo(frm.Handle));
        Win32.SetWndFullScreen(frm.Handle);
        // Resizing happens asynchronously, so the width is polled the same way before the size
        // asserts.
        for (int i = 0; i < 20 && frm.Width < Win32.GetSystemMetricsX(); i++) {
          Application.DoEvents();
          System.Threading.Thread.Sleep(50);
        }
        // Mono counts a frame around the window that fills the screen
        Assert.That(frm.Width, Is.GreaterThanOrEqualTo(Win32.GetSystemMetricsX()));
        Assert.That(frm.Height, Is.GreaterThanOrEqualTo(Win32.GetSystemMetricsY()));
      }
    }

    [Test]
    public void FormsFindEachOtherByTitleUnderAWindowManager() {
      // Starts the window manager named in the code, because this lookup is expected to need one;
      // the process is killed in finally even if an assert fails.
      System.Diagnostics.Process wm = System.Diagnostics.Process.Start("openbox");
      try {
        System.Threading.Thread.Sleep(1000);
        using (Form a = new Form { Text = "Alpha Inspektion 4711" })
        using (Form b = new Form { Text = "Beta Prüfung 0815" }) {
          a.Show();
          b.Show();
          // Polls up to 40 times at 50 ms, about two seconds, until the first form can see the
          // second by title.
          for (int i = 0; i < 40 && Win32.FindWindowWithTitle(a.Handle, b.Text) != b.Handle; i++) {
            Application.DoEvents();
            System.Threading.Thread.Sleep(50);
          }
          Assert.That(Win32.FindWindowWithTitle(a.Handle, "Beta Prüfung 0815"), Is.EqualTo(b.Handle));
          Assert.That(Win32.FindWindowWithTitle(b.Handle, "Alpha Inspektion 4711"), Is.EqualTo(a.Handle));
          // A title with a fresh GUID matches no window, so IntPtr.Zero is the expected "not
          // found" result.
          Assert.That(Win32.FindWindowWithTitle(a.Handle, "Gamma " + Guid.NewGuid()), Is.EqualTo(IntPtr.Zero));
        }
      } finally {
        wm.Kill();
        wm.WaitForExit();
      }
    }

    [Test]
    public void CreateProcStartsAProgram() {
      string file = Path.Combine(Setup.Dir, "started.txt");
      Win32.ProcessInfo pi = new Win32.ProcessInfo();
      // The file path is passed as the argument of the started program, which creates the file; pi
      // is expected to receive the process id.
      Assert.That(Win32.CreateProc("touch", file, pi), Is.True);
      Assert.That(pi.ProcessId, Is.GreaterThan(0));
      // The started program runs on its own, so the test waits up to about five seconds for the
      // file to appear.
      for (int i = 0; i < 100 && !File.Exists(file); i++) System.Threading.Thread.Sleep(50);
      Assert.That(File.Exists(file), Is.True);
    }
  }
}
