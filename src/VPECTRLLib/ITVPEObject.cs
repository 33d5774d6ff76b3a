/*
 * Declares a COM interface through which .NET code reads and changes the settings of one object
 * held by a native component. The settings cover pen, font and text style, colours, hatch and
 * gradient fill, barcode parameters, divider lines, pictures and form-control values, plus
 * read-only identity and bounds. The interface has no managed implementation; each call goes
 * through the runtime's COM interop layer to the underlying object, and nothing is cached on the
 * managed side. Every member carries a dispatch ID for late-bound callers, while the order of
 * declaration fixes the vtable slots used by early-bound calls, so members must not be reordered,
 * inserted or removed.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace VPECTRLLib{

  /// <summary>
  /// ComImport with this Guid makes the runtime treat the type as an existing COM interface whose
  /// IID is that GUID. Casting a COM object wrapper to this type triggers a QueryInterface for that
  /// IID, and the cast throws InvalidCastException if the object does not support it. The GUID and
  /// the member layout must both match the native type library exactly.
  /// </summary>
  [ComImport, Guid("BD9B99AA-B6EA-4B2F-B50A-28BF8C995947"), TypeLibType((short)0x10C0)]
  public interface ITVPEObject{
    /// <summary>
    /// Declares only a getter, so code that tries to assign ObjectHandle will not compile. Each
    /// read is a fresh call into the COM object.
    /// </summary>
    [DispId(1)]
    int ObjectHandle { [DispId(1), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; }

    /// <summary>
    /// Members marked InternalCall on a ComImport interface have no managed body; the interop layer
    /// routes the call, and a failing HRESULT from the component is raised as an exception, usually
    /// COMException. SetPen passes size, style and colour in one call, while PenSize, PenStyle and
    /// PenColor each expose one value through its own dispatch member.
    /// </summary>
    [DispId(531), MethodImpl(MethodImplOptions.InternalCall)]
    void SetPen([In] int Size, [In] int Style, [ComAliasName("stdole.OLE_COLOR"), In] uint Color);

    /// <summary>
    /// Getter and setter share DispId 500, which is how IDispatch works: a late-bound caller uses
    /// the same number and picks property-get or property-put through the invoke flags. Values pass
    /// through unchanged, with no range check on the managed side.
    /// </summary>
    [DispId(500)]
    int PenSize { [DispId(500), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(500), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    [DispId(501)]
    int PenStyle { [DispId(501), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(501), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    /// <summary>
    /// OLE_COLOR is carried as a 32-bit unsigned integer; ComAliasName only records the
    /// type-library alias and does not change how the value is marshalled. In the usual RGB form
    /// the low byte is red, so pure red is 0x000000FF and pure blue is 0x00FF0000.
    /// </summary>
    [DispId(502)]
    [ComAliasName("stdole.OLE_COLOR")]
    uint PenColor { [DispId(502), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [return: ComAliasName("stdole.OLE_COLOR")] get; [DispId(502), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: ComAliasName("stdole.OLE_COLOR"), In] set; }

    /// <summary>
    /// Takes no arguments; it is a separate dispatch member from SetPen and the three pen
    /// properties.
    /// </summary>
    [DispId(532), MethodImpl(MethodImplOptions.InternalCall)]
    void NoPen();

    /// <summary>
    /// Both codes are plain integers handed to the component as they are. Any check on which
    /// combinations are valid happens on the native side.
    /// </summary>
    [DispId(503), MethodImpl(MethodImplOptions.InternalCall)]
    void SetBarcodeParms([In] int MainCode, [In] int AddCode);

    [DispId(504)]
    int BarcodeAlignment { [DispId(504), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(504), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    /// <summary>
    /// The managed string is marshalled as a BSTR that the interop layer allocates for the call and
    /// frees afterwards, so the component never holds the managed string itself.
    /// </summary>
    [DispId(533), MethodImpl(MethodImplOptions.InternalCall)]
    void SelectFont([MarshalAs(UnmanagedType.BStr), In] string Name, [In] int Size);

    /// <summary>
    /// Same signature as SelectFont but a different dispatch ID, so these are two distinct native
    /// entry points. Neither can stand in for the other without changing which native method runs.
    /// </summary>
    [DispId(534), MethodImpl(MethodImplOptions.InternalCall)]
    void SetFont([MarshalAs(UnmanagedType.BStr), In] string Name, [In] int Size);

    /// <summary>
    /// On a get, the returned BSTR becomes a new managed string and the native buffer is released
    /// by the marshaller.
    /// </summary>
    [DispId(505)]
    string FontName{ [DispId(505), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(505), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: MarshalAs(UnmanagedType.BStr), In] set; }

    [DispId(506)]
    int FontSize { [DispId(506), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(506), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    [DispId(507)]
    int CharSet { [DispId(507), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(507), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    /// <summary>
    /// With no MarshalAs, bool parameters on a COM interface are marshalled as VARIANT_BOOL, so
    /// true crosses as -1 and false as 0. The alignment comes first, then the four style flags in
    /// the order bold, underlined, italic, strike-out; swapping arguments silently sets the wrong
    /// style.
    /// </summary>
    [DispId(535), MethodImpl(MethodImplOptions.InternalCall)]
    void SetFontAttr([In] int Alignment, [In] bool Bold, [In] bool Underlined, [In] bool Italic, [In] bool StrikeOut);

    [DispId(508)]
    int TextAlignment { [DispId(508), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(508), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    [DispId(509)]
    bool TextBold { [DispId(509), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(509), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    [DispId(510)]
    bool TextUnderline { [DispId(510), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(510), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    /// <summary>
    /// Declared here with DispId 530 although its neighbours run from 508 to 512. This shows that
    /// declaration order follows the native vtable, not the dispatch numbers. TextUnderline and
    /// TextUnderlined are separate members with separate IDs.
    /// </summary>
    [DispId(530)]
    bool TextUnderlined { [DispId(530), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(530), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    [DispId(511)]
    bool TextStrikeOut { [DispId(511), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(511), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    [DispId(512)]
    bool TextItalic { [DispId(512), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(512), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    [DispId(513)]
    [ComAliasName("stdole.OLE_COLOR")]
    uint TextColor { [DispId(513), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [return: ComAliasName("stdole.OLE_COLOR")] get; [DispId(513), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: ComAliasName("stdole.OLE_COLOR"), In] set; }

    /// <summary>
    /// Another OLE_COLOR value, marshalled as an unsigned 32-bit integer like the other colour
    /// properties.
    /// </summary>
    [DispId(514)]
    [ComAliasName("stdole.OLE_COLOR")]
    uint BkgColor { [DispId(514), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [return: ComAliasName("stdole.OLE_COLOR")] get; [DispId(514), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: ComAliasName("stdole.OLE_COLOR"), In] set; }

    [DispId(515)]
    int HatchStyle { [DispId(515), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(515), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    [DispId(516)]
    [ComAliasName("stdole.OLE_COLOR")]
    uint HatchColor { [DispId(516), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [return: ComAliasName("stdole.OLE_COLOR")] get; [DispId(516), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: ComAliasName("stdole.OLE_COLOR"), In] set; }

    /// <summary>
    /// The integer passes through unchanged. Its units and accepted range are defined by the
    /// component, not here.
    /// </summary>
    [DispId(517)]
    int Rotation { [DispId(517), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(517), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    [DispId(527)]
    int PicturePage { [DispId(527), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(527), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    [DispId(528)]
    int PictureType { [DispId(528), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(528), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    [DispId(518)]
    [ComAliasName("stdole.OLE_COLOR")]
    uint BkgGradientStartColor { [DispId(518), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [return: ComAliasName("stdole.OLE_COLOR")] get; [DispId(518), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: ComAliasName("stdole.OLE_COLOR"), In] set; }

    /// <summary>
    /// DispId and ComAliasName sit in one attribute list here; this has the same effect as the two
    /// separate lists used on the other colour properties.
    /// </summary>
    [DispId(519), ComAliasName("stdole.OLE_COLOR")]
    uint BkgGradientEndColor { [DispId(519), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [return: ComAliasName("stdole.OLE_COLOR")] get; [DispId(519), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: ComAliasName("stdole.OLE_COLOR"), In] set; }

    [DispId(520)]
    int BkgGradientRotation { [DispId(520), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(520), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    /// <summary>
    /// Like the other bool properties, this crosses as a VARIANT_BOOL.
    /// </summary>
    [DispId(529)]
    bool TransparentMode { [DispId(529), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(529), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    [DispId(521)]
    int BkgMode { [DispId(521), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(521), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    [DispId(522)]
    int BarcodeMainTextParms { [DispId(522), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(522), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    [DispId(523)]
    int BarcodeAddTextParms { [DispId(523), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(523), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    [DispId(524)]
    int BarcodeAutoChecksum { [DispId(524), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(524), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    [DispId(525)]
    int BarcodeThinBar { [DispId(525), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(525), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    [DispId(526)]
    int BarcodeThickBar { [DispId(526), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(526), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    /// <summary>
    /// Viewable, Printable, Streamable and Shadowed form a group of independent read/write flags
    /// with consecutive dispatch IDs from 750 to 753.
    /// </summary>
    [DispId(750)]
    bool Viewable { [DispId(750), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(750), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    [DispId(751)]
    bool Printable { [DispId(751), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(751), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    [DispId(752)]
    bool Streamable { [DispId(752), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(752), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    [DispId(753)]
    bool Shadowed { [DispId(753), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(753), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    /// <summary>
    /// The 1007–1017 block holds integer and colour settings that are each read and written on
    /// their own. Setting one does not assign the others through this interface.
    /// </summary>
    [DispId(1007)]
    int CharCount { [DispId(1007), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(1007), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    [DispId(1008)]
    int DividerPenSize { [DispId(1008), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(1008), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    [DispId(1009)]
    [ComAliasName("stdole.OLE_COLOR")]
    uint DividerPenColor { [DispId(1009), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [return: ComAliasName("stdole.OLE_COLOR")] get; [DispId(1009), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: ComAliasName("stdole.OLE_COLOR"), In] set; }

    /// <summary>
    /// The name is kept exactly as the native type library exposes it; renaming it in C# would not
    /// change its DispId or vtable slot but would break callers that use the current name.
    /// </summary>
    [DispId(1010)]
    int AltDividerNPosition { [DispId(1010), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(1010), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    [DispId(1011)]
    int AltDividerPenSize { [DispId(1011), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(1011), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    [DispId(1012)]
    [ComAliasName("stdole.OLE_COLOR")]
    uint AltDividerPenColor { [DispId(1012), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [return: ComAliasName("stdole.OLE_COLOR")] get; [DispId(1012), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: ComAliasName("stdole.OLE_COLOR"), In] set; }

    [DispId(1013)]
    int BottomLinePenSize { [DispId(1013), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(1013), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    [DispId(1014)]
    [ComAliasName("stdole.OLE_COLOR")]
    uint BottomLinePenColor { [DispId(1014), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [return: ComAliasName("stdole.OLE_COLOR")] get; [DispId(1014), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: ComAliasName("stdole.OLE_COLOR"), In] set; }

    [DispId(1015)]
    int DividerStyle { [DispId(1015), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(1015), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    [DispId(1016)]
    int AltDividerStyle { [DispId(1016), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(1016), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    /// <summary>
    /// Passed as a single integer; how its bits are read is up to the component.
    /// </summary>
    [DispId(1017)]
    int FormFieldFlags { [DispId(1017), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(1017), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    /// <summary>
    /// Read-only, like the other members from DispId 1500 on that lack setters. Assigning to them
    /// is a compile error rather than a runtime failure.
    /// </summary>
    [DispId(1500)]
    int Kind { [DispId(1500), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; }

    [DispId(1501)]
    string Text { [DispId(1501), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }

    /// <summary>
    /// DispId 1513 sits between 1501 and 1502 in the declaration. The slot position, not the
    /// number, decides which native method an early-bound call reaches.
    /// </summary>
    [DispId(1513)]
    string ResolvedText { [DispId(1513), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }

    /// <summary>
    /// nLeft, nTop, nRight and nBottom are four separate read-only calls. Reading all four costs
    /// four round trips to the COM object, and nothing here makes them a consistent snapshot.
    /// </summary>
    [DispId(1502)]
    int nLeft { [DispId(1502), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; }

    [DispId(1503)]
    int nTop { [DispId(1503), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; }

    [DispId(1504)]
    int nRight { [DispId(1504), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; }

    [DispId(1505)]
    int nBottom { [DispId(1505), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; }

    [DispId(1506)]
    string Name { [DispId(1506), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }

    /// <summary>
    /// Pairs with InsertedVpeObjectPageNo below, which takes an index. The count bounds the indexes
    /// a caller would normally pass.
    /// </summary>
    [DispId(1507)]
    int InsertedVpeObjectCount { [DispId(1507), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; }

    /// <summary>
    /// The index is passed through without any bounds check on the managed side. An index the
    /// component rejects surfaces as an exception raised from its failing HRESULT.
    /// </summary>
    [DispId(1509), MethodImpl(MethodImplOptions.InternalCall)]
    int InsertedVpeObjectPageNo([In] int Index);

    /// <summary>
    /// A plain read/write integer; its name is kept as it stands.
    /// </summary>
    [DispId(1510)]
    int UDOlParam { [DispId(1510), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(1510), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    /// <summary>
    /// A BSTR property in both directions: the setter copies the managed string into a BSTR for the
    /// call, and the getter returns a new managed string.
    /// </summary>
    [DispId(1514)]
    string PictureFileName { [DispId(1514), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(1514), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: MarshalAs(UnmanagedType.BStr), In] set; }

    [DispId(1515)]
    int PictureFlags { [DispId(1515), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(1515), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    /// <summary>
    /// Starts the form-control group with DispIds from 2000. As with the other bools, the value
    /// crosses as a VARIANT_BOOL.
    /// </summary>
    [DispId(2000)]
    bool ControlEnabled { [DispId(2000), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(2000), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    [DispId(2001)]
    int ControlTabIndex { [DispId(2001), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(2001), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    /// <summary>
    /// ControlAsInteger and ControlAsString are separate dispatch members. Whether writing one
    /// changes what the other returns is decided by the component, not by this interface.
    /// </summary>
    [DispId(2005)]
    int ControlAsInteger { [DispId(2005), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(2005), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }

    /// <summary>
    /// Last slot of the interface. New members can only be added after it, and only if the native
    /// type library adds them in the same position.
    /// </summary>
    [DispId(2006)]
    string ControlAsString { [DispId(2006), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(2006), TypeLibFunc((short)0x400), MethodImpl(MethodImplOptions.InternalCall)] [param: MarshalAs(UnmanagedType.BStr), In] set; }
  }
}
