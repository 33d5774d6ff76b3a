// Example for part 003 (TORLATIX.Basics): runs each job of the library as a program of the suite does.
// Usage: Basics.exe [work folder] [seconds to show the translated form] [full]
using System;
using System.IO;
using System.Windows.Forms;
using TORLATIX.Basics;
using TORLATIX.DebugUtilities;

/// <summary>
/// Works through six jobs in order: settings, debug output, translation, file search, separator and
/// paths, then the Win32 and COM helpers. An optional window step follows. Later jobs reuse what
/// earlier ones made: the work folder, the settings document and the translated form.
/// </summary>
static class Program {
  [STAThread]
  static void Main(string[] args) {
    // Without an argument the work folder is BasicsExample under the temp folder. GetFullPath
    // turns a relative argument into an absolute one, because job 1 passes this folder as the
    // application path.
    string sDir = Path.GetFullPath(args.Length > 0 ? args[0] : Path.Combine(Path.GetTempPath(), "BasicsExample"));
    Directory.CreateDirectory(sDir);

    // Job 1: settings documents below an absolute application path, written and read back
    TORLATIXSettings.SetGlobalParameters(sDir, "", false);
    // DebugSettings.ini is written into the work folder before any settings or debug call runs, so
    // the module flags read in job 2 come from this text.
    File.WriteAllText(Path.Combine(sDir, "DebugSettings.ini"),
      "[Global]\r\nSendToDebuggerLog=0\r\nOutputLevel=1\r\n[ModuleFlags]\r\nExample=0x46\r\n");
    TORLATIXSettings settings = new TORLATIXSettings("Example");
    // The document is created before the writes below, and the same object then reads the values
    // back.
    settings.CreateDocument();
    settings.WriteSetting("Window", "Title", "Basics example");
    settings.WriteSetting("Window", "Width", 640);
    settings.WriteSetting("Window", "Maximized", true);
    settings.WriteSetting("Window", "Zoom", 1.5);
    // Written in hex form but read back with GetSettingInt and printed with {4:X}, so the line
    // shows FF8000 when the hex value survives the round trip.
    settings.WriteSettingHexInt("Window", "Colour", 0xFF8000);
    Console.WriteLine("Settings document: " + settings.DocumentPath);
    // Section and key are asked for in lower case here, though they were written as Window and
    // Title, so this print shows whether lookups ignore case. The other reads use the written
    // spelling.
    Console.WriteLine("  Title={0} Width={1} Maximized={2} Zoom={3} Colour={4:X}",
      settings.GetSettingString("window", "title", "?"), settings.GetSettingInt("Window", "Width", 0),
      settings.GetSettingBool("Window", "Maximized", false), settings.GetSettingFloat("Window", "Zoom", 0),
      settings.GetSettingInt("Window", "Colour", 0));
    // Height is never written, so the first read exercises the default path with 480. The second
    // object points at a document named nowhere that nothing here creates.
    Console.WriteLine("  missing key: {0}, missing document: {1}", settings.GetSettingInt("Window", "Height", 480),
      new TORLATIXSettings(sDir, "nowhere", "None").GetSettingString("A", "B", "default"));

    // Job 2: debug output filtered by type and by the module flags of DebugSettings.ini
    uint flags = DebugOutput.GetModuleFlags("Example", true);
    Console.WriteLine("Module flags of Example: 0x{0:X}", flags);
    DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.Error, "Program", "Main", "an error reaches the monitor");
    DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.Info, "Program", "Main", "plain info is filtered out", 0);
    // The message type's value is used directly as a bit in the module flags read above. The
    // module message is written only when the Info bit is set there.
    if ((flags & (uint)DebugOutput.DebMsgTypes.Info) != 0)
      DebugOutput.WriteModuleMessage(DebugOutput.DebMsgTypes.Info, DebugOutput.DebMsgClasses.System, "Program", "Main",
                                     "module info passes by its flags", 2);
    DebugOutput.WriteTCMessage(DebugOutput.DebMsgTypes.Exception, DebugOutput.DebMsgClasses.System, "Program", "Main",
                               "an exception reaches the monitor", 1);

    // Job 3: language files, a string and a small form translated
    string sLng = Path.Combine(sDir, "lng");
    Directory.CreateDirectory(sLng);
    // The file names join a country and the module name Example that the language object receives
    // below. Keys follow the control path: the form's own name, then dotted names for nested
    // controls such as panel1.lblName and menu.mnuFile.mnuOpen.
    File.WriteAllText(Path.Combine(sLng, "UK_Example.lng"),
      "[frmExample]\r\nfrmExample=Example window\r\nbtnOk=OK\r\npanel1.lblName=Name\r\nmenu.mnuFile=File\r\nmenu.mnuFile.mnuOpen=Open\r\n" +
      "[Messages]\r\nFileOf=\"File {1} of {2}\"\r\n");
    File.WriteAllText(Path.Combine(sLng, "GERMANY_Example.lng"),
      "[frmExample]\r\nfrmExample=Beispielfenster\r\nbtnOk=Übernehmen\r\npanel1.lblName=Name:{BR}(Pflichtfeld)\r\nmenu.mnuFile=Datei\r\nmenu.mnuFile.mnuOpen=Öffnen\r\n" +
      "[Messages]\r\nFileOf=\"Datei {1} von {2}\"\r\n");
    TORLATIXLanguage lng = new TORLATIXLanguage(sLng, "Example");
    foreach (TORLATIXLanguage.ISOLanguage l in lng.GetAvailableLanguages())
      Console.WriteLine("Available language: {0} ({1})", l.sValvaRiaName, l.sISOName);
    lng.SetNewLanguage(TORLATIXLanguage.eLanguages.lngGERMANY);
    // 3 and 7 are passed for the {1} and {2} placeholders of FileOf. The second call asks for a
    // key that neither file has, with default text as its fallback.
    Console.WriteLine("Translated: " + lng.Translate("Messages", "FileOf", "File {1} of {2}", 3, 7) +
                      ", missing: " + lng.Translate("Messages", "Missing", "default text"));
    // Every control starts with its own name as its text, so any control the translation misses
    // prints its name.
    Form frm = BuildForm();
    lng.TranslateForm(frm);
    // btnOk and menu are looked up by Name among the form's direct children only, which is why
    // BuildForm adds them straight to the form.
    Console.WriteLine("Form: {0} / {1} / {2}", frm.Text, frm.Controls["btnOk"].Text, ((MenuStrip)frm.Controls["menu"]).Items[0].Text);

    // Job 4: a file found by priority
    string sExtra = Path.Combine(sDir, "extra"), sAsm = Path.Combine(sDir, "asm");
    // Each folder gets a find.me at a different depth, extra/sub/find.me and asm/deep/er/find.me,
    // so the path SearchFile reports shows which place it tried first.
    Directory.CreateDirectory(Path.Combine(sExtra, "sub"));
    Directory.CreateDirectory(Path.Combine(sAsm, "deep", "er"));
    File.WriteAllText(Path.Combine(sExtra, "sub", "find.me"), "");
    File.WriteAllText(Path.Combine(sAsm, "deep", "er", "find.me"), "");
    string sFound;
    TORLATIXBasics.SearchFile("find.me", sExtra, sAsm, "sub", TORLATIXBasics.eBASearchFlags.AllLocal, out sFound);
    Console.WriteLine("SearchFile AllLocal: " + sFound);
    // The subfolder name none matches no folder created here, so only the subfolder search flags
    // can reach either find.me.
    TORLATIXBasics.SearchFile("find.me", sExtra, sAsm, "none",
      TORLATIXBasics.eBASearchFlags.SearchAppDir | TORLATIXBasics.eBASearchFlags.SearchSubDirs | TORLATIXBasics.eBASearchFlags.SubDirsOnlyOnApp, out sFound);
    Console.WriteLine("SearchFile SearchSubDirs|SubDirsOnlyOnApp: " + sFound);
    Console.WriteLine("SearchFile SearchPath for ls: " + (TORLATIXBasics.SearchFile("ls", "", "", "", TORLATIXBasics.eBASearchFlags.SearchPath, out sFound) ? sFound : "not found"));

    // Job 5: decimal separator, standard paths, program name
    Console.WriteLine("Decimal separator '{0}': 1,5 -> {1}", TORLATIXBasics.GetDecimalSeperator(), TORLATIXBasics.ReplaceDecimalSeparator("1,5"));
    Console.WriteLine("Paths: {0} | {1} | {2}", TORLATIXDefs.AppDataPathMiscSettings, TORLATIXDefs.AbsCommonCompanyDataPath, TORLATIXDefs.AbsUserCompanyDataPath);
    Console.WriteLine("Running program: " + TORLATIXDefs.RunningAppName);

    // Job 6: Win32 helpers and the COM test object
    Console.WriteLine("GetINIString: " + Win32.GetINIString(settings.DocumentPath, "Window", "Width", "0"));
    int iMajor, iMinor, iRev;
    ICOMInteropTest com = new clsCOMInteropTest();
    com.GetAppVersion(out iMajor, out iMinor, out iRev);
    Console.WriteLine("COM test object: {0}.{1}.{2} {3}", iMajor, iMinor, iRev, com.GetAppPathAndName());
    Console.WriteLine("Screen: {0} x {1}", Win32.GetSystemMetricsX(), Win32.GetSystemMetricsY());
    Win32.ProcessInfo pi = new Win32.ProcessInfo();
    // C# evaluates arguments left to right, so pi.ProcessId is read after CreateProc has had pi.
    Console.WriteLine("CreateProc touch: {0}, process {1}", Win32.CreateProc("touch", "\"" + Path.Combine(sDir, "created.txt") + "\"", pi), pi.ProcessId);

    if (args.Length > 1) {
      // shows the translated form; half way the helpers read its title and, with "full", fill the screen
      Timer t = new Timer();
      // Each tick takes half the given time. With 4 seconds the interval is 2000 ms; the first
      // tick prints and the second closes the form, so the form shows for 4 seconds in all.
      t.Interval = int.Parse(args[1]) * 500;
      t.Tick += delegate {
        // Tag serves as a flag. It is null on the first tick and holds the handle afterwards, so
        // the second tick closes the form.
        if (t.Tag != null) { frm.Close(); return; }
        t.Tag = frm.Handle;
        Console.WriteLine("Window text: " + Win32.GetWindowText(frm.Handle) + ", found by title: " +
                          (Win32.FindWindowWithTitle(frm.Handle, "Beispiel") == frm.Handle));
        // Any third argument, not only the word full, makes the form fill the screen.
        if (args.Length > 2) Win32.SetWndFullScreen(frm.Handle);
      };
      t.Start();
      // A Windows Forms timer ticks on this UI thread, so the handler touches frm from its own
      // thread. Run returns once the second tick closes the form.
      Application.Run(frm);
    }
    Console.WriteLine("Debug monitor log: " + Path.Combine(Path.GetTempPath(), "MLMailSlotDataToDebug.log"));
  }

  /// <summary>
  /// The label sits inside panel1 and the Open item under mnuFile. This nesting produces the dotted
  /// keys in the language files.
  /// </summary>
  static Form BuildForm() {
    Form frm = new Form { Name = "frmExample", Text = "frmExample", ClientSize = new System.Drawing.Size(320, 160) };
    MenuStrip menu = new MenuStrip { Name = "menu" };
    ToolStripMenuItem file = new ToolStripMenuItem { Name = "mnuFile", Text = "mnuFile" };
    file.DropDownItems.Add(new ToolStripMenuItem { Name = "mnuOpen", Text = "mnuOpen" });
    menu.Items.Add(file);
    Panel panel = new Panel { Name = "panel1", Location = new System.Drawing.Point(10, 40), Size = new System.Drawing.Size(300, 50) };
    panel.Controls.Add(new Label { Name = "lblName", Text = "lblName", AutoSize = true });
    Button ok = new Button { Name = "btnOk", Text = "btnOk", Location = new System.Drawing.Point(10, 110), Size = new System.Drawing.Size(120, 30) };
    frm.Controls.Add(ok);
    frm.Controls.Add(panel);
    frm.Controls.Add(menu);
    frm.MainMenuStrip = menu;
    return frm;
  }
}
