namespace VPECTRLLib {
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    [TypeLibType(4288)]
    [Guid("71BB91BC-C464-4E27-9359-263C5132AEA0")]
    [ComImport()]
    public interface IVpeControl {
        
        /// <summary>Datentype: IPictureDisp (p0)</summary>
        /// <param name="p0">O IPictureDisp type: I-Param</param>
        [TypeLibFunc(1024)]
        [DispId(0xdd)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void let_UDOPicture([In, MarshalAs(UnmanagedType.Interface), ComAliasName("stdole.IPictureDisp")] stdole.IPictureDisp p0);
        
        /// <summary>AboutBox ()</summary>
        [DispId(-552)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void AboutBox();
        
        /// <summary>Refresh ()</summary>
        [DispId(-550)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Refresh();
        
        /// <summary>CloseDoc (): Return Value: bool</summary>
        [DispId(0x40)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool CloseDoc();
        
        /// <summary>OpenDoc ()</summary>
        [DispId(0x41)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void OpenDoc();
        
        /// <summary>Preview ()</summary>
        [DispId(0x42)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Preview();
        
        /// <summary>CenterPreview (): I-Param: dWidth, I-Param: dHeight, I-Param: bOnScreen</summary>
        [DispId(0x43)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void CenterPreview([In] int Width, [In] int Height, [In] bool OnScreen);
        
        /// <summary>RefreshDoc ()</summary>
        [TypeLibFunc(64)]
        [DispId(0x44)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void RefreshDoc();
        
        /// <summary>WriteDoc (): I-Param: sFileName, Return Value: bool</summary>
        [DispId(0x45)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool WriteDoc([In, MarshalAs(UnmanagedType.BStr)] string FileName);
        
        /// <summary>ReadDoc (): I-Param: sFileName, Return Value: bool</summary>
        [DispId(70)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool ReadDoc([In, MarshalAs(UnmanagedType.BStr)] string FileName);
        
        /// <summary>SetupPrinter (): I-Param: sPrinterSetupFileName, I-Param: dDialogControl, Return Value: Short</summary>
        [DispId(0x47)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        short SetupPrinter([In, MarshalAs(UnmanagedType.BStr)] string FileName, [In] short DialogControl);
        
        /// <summary>PreviewDoc (): I-Param: dLeft, I-Param: dTop, I-Param: dRight, I-Param: dBottom, I-Param: dShowHide</summary>
        [DispId(0x48)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void PreviewDoc([In] int Left, [In] int Top, [In] int Right, [In] int Bottom, [In] short ShowHide);
        
        /// <summary>PrintDoc (): I-Param: bWithSetup</summary>
        [DispId(0x49)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void PrintDoc([In] bool WithSetup);
        
        /// <summary>PageBreak (), Return Value: bool</summary>
        [DispId(0x4a)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool PageBreak();
        
        /// <summary>StoreSet (): I-Param: dID</summary>
        [DispId(0x4b)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void StoreSet([In] int ID);
        
        /// <summary>UseSet (): I-Param: dID</summary>
        [DispId(0x4c)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void UseSet([In] int ID);
        
        /// <summary>RemoveSet (): I-Param: dID</summary>
        [DispId(0x4d)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void RemoveSet([In] int ID);
        
        /// <summary>SetDefOutRect (): I-Param: dLeft, I-Param: dTop, I-Param: dRight, I-Param: dBottom</summary>
        [DispId(0x4e)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetDefOutRect([In] int Left, [In] int Top, [In] int Right, [In] int Bottom);
        
        /// <summary>StorePos ()</summary>
        [DispId(0x4f)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void StorePos();
        
        /// <summary>RestorePos ()</summary>
        [DispId(80)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void RestorePos();
        
        /// <summary>SetPen (): I-Param: dSize, I-Param: dStyle, I-Param: lColor</summary>
        [DispId(0x51)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetPen([In] short Size, [In] short Style, [In, ComAliasName("stdole.OLE_COLOR")] uint Color);
        
        /// <summary>NoPen ()</summary>
        [DispId(0x52)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void NoPen();
        
        /// <summary>Line (): I-Param: dStartX, I-Param: dStartY, I-Param: dEndX, I-Param: dEndY</summary>
        [DispId(0x53)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Line([In] int StartX, [In] int StartY, [In] int EndX, [In] int EndY);
        
        /// <summary>VpeLine (): I-Param: dStartX, I-Param: dStartY, I-Param: dEndX, I-Param: dEndY</summary>
        [DispId(0x54)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void VpeLine([In] int StartX, [In] int StartY, [In] int EndX, [In] int EndY);
        
        /// <summary>Box (): I-Param: dLeft, I-Param: dTop, I-Param: dRight, I-Param: dBottom</summary>
        [DispId(0x55)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Box([In] int Left, [In] int Top, [In] int Right, [In] int Bottom);
        
        /// <summary>Ellipse (): I-Param: dLeft, I-Param: dTop, I-Param: dRight, I-Param: dBottom</summary>
        [DispId(0x56)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Ellipse([In] int Left, [In] int Top, [In] int Right, [In] int Bottom);
        
        /// <summary>Pie (): I-Param: dLeft, I-Param: dTop, I-Param: dRight, I-Param: dBottom, I-Param: dStartAngle, I-Param: dEndAngle</summary>
        [DispId(0x57)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Pie([In] int Left, [In] int Top, [In] int Right, [In] int Bottom, [In] short StartAngle, [In] short EndAngle);
        
        /// <summary>SelectFont (): I-Param: sFontName, I-Param: dFontSize</summary>
        [DispId(0x58)]
        [TypeLibFunc(64)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SelectFont([In, MarshalAs(UnmanagedType.BStr)] string Name, [In] short Size);
        
        /// <summary>SetFontAttr (): I-Param: dAlignment, I-Param: bBold, I-Param: bUnderline, I-Param: bItalic</summary>
        [DispId(0x59)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetFontAttr([In] short Alignment, [In] bool Bold, [In] bool Underline, [In] bool Italic, [In] bool StrikeOut);
        
        /// <summary>Write (): I-Param: dLeft, I-Param: dTop, I-Param: dRight, I-Param: dBottom, I-Param: sText, Return Value: Long</summary>
        [DispId(90)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int Write([In] int Left, [In] int Top, [In] int Right, [In] int Bottom, [In, MarshalAs(UnmanagedType.BStr)] string Text);
        
        /// <summary>VpeWrite (): I-Param: dLeft, I-Param: dTop, I-Param: dRight, I-Param: dBottom, I-Param: sText, Return Value: Long</summary>
        [DispId(0x5b)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int VpeWrite([In] int Left, [In] int Top, [In] int Right, [In] int Bottom, [In, MarshalAs(UnmanagedType.BStr)] string Text);
        
        /// <summary>WriteBox (): I-Param: dLeft, I-Param: dTop, I-Param: dRight, I-Param: dBottom, I-Param: sText, Return Value: Long</summary>
        [DispId(0x5c)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int WriteBox([In] int Left, [In] int Top, [In] int Right, [In] int Bottom, [In, MarshalAs(UnmanagedType.BStr)] string Text);
        
        /// <summary>Print (): I-Param: dX, I-Param: dY, I-Param: sText, Return Value: Long</summary>
        [DispId(0x5d)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int Print([In] int X, [In] int Y, [In, MarshalAs(UnmanagedType.BStr)] string Text);
        
        /// <summary>VpePrint (): I-Param: dX, I-Param: dY, I-Param: sText, Return Value: Long</summary>
        [DispId(0x5e)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int VpePrint([In] int X, [In] int Y, [In, MarshalAs(UnmanagedType.BStr)] string Text);
        
        /// <summary>PrintBox (): I-Param: dX, I-Param: dY, I-Param: sText, Return Value: Long</summary>
        [DispId(0x5f)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int PrintBox([In] int X, [In] int Y, [In, MarshalAs(UnmanagedType.BStr)] string Text);
        
        /// <summary>DefineHeader (): I-Param: dLeft, I-Param: dTop, I-Param: dRight, I-Param: dBottom, I-Param: sText</summary>
        [DispId(0x60)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void DefineHeader([In] int Left, [In] int Top, [In] int Right, [In] int Bottom, [In, MarshalAs(UnmanagedType.BStr)] string Text);
        
        /// <summary>DefineFooter (): I-Param: dLeft, I-Param: dTop, I-Param: dRight, I-Param: dBottom, I-Param: sText</summary>
        [DispId(0x61)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void DefineFooter([In] int Left, [In] int Top, [In] int Right, [In] int Bottom, [In, MarshalAs(UnmanagedType.BStr)] string Text);
        
        /// <summary>DefaultBitmapDPI (): I-Param: wDPI_X, I-Param: wDPI_Y</summary>
        [TypeLibFunc(64)]
        [DispId(0x62)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void DefaultBitmapDPI([In] short DPI_X, [In] short DPI_Y);
        
        /// <summary>GetPictureTypes (): I-Param: bWithFilters</summary>
        [DispId(0x63)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetPictureTypes([In] bool WithFilters);
        
        /// <summary>Picture (): I-Param: dLeft, I-Param: dTop, I-Param: dRight, I-Param: dBottom, I-Param: sFileName, I-Param: Flags, Return Value: Long</summary>
        [DispId(100)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int Picture([In] int Left, [In] int Top, [In] int Right, [In] int Bottom, [In, MarshalAs(UnmanagedType.BStr)] string FileName, [In] int Flags);
        
        /// <summary>PictureResID (): I-Param: dLeft, I-Param: dTop, I-Param: dRight, I-Param: dBottom, I-Param: lInstance, I-Param: ResourceID, I-Param: Flags, Return Value: Long</summary>
        [DispId(0x65)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int PictureResID([In] int Left, [In] int Top, [In] int Right, [In] int Bottom, [In] int hInstance, [In] int RessourceID, [In] int Flags);
        
        /// <summary>PictureResName (): I-Param: dLeft, I-Param: dTop, I-Param: dRight, I-Param: dBottom, I-Param: hInstance, I-Param: sRessourceName, I-Param: Flags, Return Value: Long</summary>
        [DispId(0x66)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int PictureResName([In] int Left, [In] int Top, [In] int Right, [In] int Bottom, [In] int hInstance, [In, MarshalAs(UnmanagedType.BStr)] string RessourceName, [In] int Flags);
        
        /// <summary>PictureDIB (): I-Param: dLeft, I-Param: dTop, I-Param: dRight, I-Param: dBottom, I-Param: hDIB, I-Param: Flags</summary>
        [DispId(0x67)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int PictureDIB([In] int Left, [In] int Top, [In] int Right, [In] int Bottom, [In] int hDIB, [In] int Flags);
        
        /// <summary>SetBarcodeParms (): I-Param: dTopBottom, I-Param: dAddTopBottom</summary>
        [DispId(0x68)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetBarcodeParms([In] int TopBottom, [In] int AddTopBottom);
        
        /// <summary>Barcode (): I-Param: dLeft, I-Param: dTop, I-Param: dRight, I-Param: dBottom, I-Param: dCodeType, I-Param: sCode, I-Param: sAddCode</summary>
        [DispId(0x69)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Barcode([In] int Left, [In] int Top, [In] int Right, [In] int Bottom, [In] short CodeType, [In, MarshalAs(UnmanagedType.BStr)] string Code, [In, MarshalAs(UnmanagedType.BStr)] string AddCode);
        
        /// <summary>AddPolyPoint (): I-Param: hPolyLine, I-Param: dX, I-Param: dY</summary>
        [DispId(0x6a)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void AddPolyPoint([In] int hPolyLine, [In] int X, [In] int Y);
        
        /// <summary>AddPolygonPoint (): I-Param: hPolygon, I-Param: dX, I-Param: dY</summary>
        [DispId(0x6b)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void AddPolygonPoint([In] int hPolygon, [In] int X, [In] int Y);
        
        /// <summary>PolyLine (): I-Param: dCount, Return Value: Long</summary>
        [DispId(0x6c)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int PolyLine([In] int Count);
        
        /// <summary>Polygon (): I-Param: dCount, Return Value: Long</summary>
        [DispId(0x6d)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int Polygon([In] int Count);
        
        /// <summary>SetPrintOffset (): I-Param: dOffsetX, I-Param: dOffsetY</summary>
        [DispId(110)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetPrintOffset([In] short OffsetX, [In] short OffsetY);
        
        /// <summary>GetPicturePageCount (): I-Param: sFileName, Return Value: Long</summary>
        [DispId(0x6f)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int GetPicturePageCount([In, MarshalAs(UnmanagedType.BStr)] string FileName);
        
        /// <summary>SetOutRect (): I-Param: dLeft, I-Param: dTop, I-Param: dRight, I-Param: dBottom</summary>
        [DispId(0x71)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetOutRect([In] int Left, [In] int Top, [In] int Right, [In] int Bottom);
        
        /// <summary>OpenProgressBar ()</summary>
        [DispId(0x7c)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void OpenProgressBar();
        
        /// <summary>CloseProgressBar ()</summary>
        [DispId(0x7d)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void CloseProgressBar();
        
        /// <summary>RenderPrint (): I-Param: dX, I-Param: dY, I-Param: sText, Return Value: Short</summary>
        [DispId(0x7e)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        short RenderPrint([In] int X, [In] int Y, [In, MarshalAs(UnmanagedType.BStr)] string Text);
        
        /// <summary>RenderPrintBox (): I-Param: dX, I-Param: dY, I-Param: sText, Return Value: Short</summary>
        [DispId(0x7f)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        short RenderPrintBox([In] int X, [In] int Y, [In, MarshalAs(UnmanagedType.BStr)] string Text);
        
        /// <summary>RenderWrite (): I-Param: dLeft, I-Param: dTop, I-Param: dRight, I-Param: dBottom, I-Param: sText, Return Value: Short</summary>
        [DispId(0x80)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        short RenderWrite([In] int Left, [In] int Top, [In] int Right, [In] int Bottom, [In, MarshalAs(UnmanagedType.BStr)] string Text);
        
        /// <summary>RenderWriteBox (): I-Param: dLeft, I-Param: dTop, I-Param: dRight, I-Param: dBottom, I-Param: sText, Return Value: Short</summary>
        [DispId(0x81)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        short RenderWriteBox([In] int Left, [In] int Top, [In] int Right, [In] int Bottom, [In, MarshalAs(UnmanagedType.BStr)] string Text);
        
        /// <summary>RenderPicture (): I-Param: dWidth, I-Param: dHeight, I-Param: sFileName, I-Param: Flags</summary>
        [DispId(130)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void RenderPicture([In] int Width, [In] int Height, [In, MarshalAs(UnmanagedType.BStr)] string FileName, [In] int Flags);
        
        /// <summary>RenderPictureDIB (): I-Param: dWidth, I-Param: dHeight, I-Param: hDIB</summary>
        [DispId(0x83)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void RenderPictureDIB([In] int Width, [In] int Height, [In] int hDIB);
        
        /// <summary>RenderPictureResID (): I-Param: dWidth, I-Param: dHeight, I-Param: lInstance, I-Param: ResourceID</summary>
        [DispId(0x84)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void RenderPictureResID([In] int Width, [In] int Height, [In] int hInstance, [In] int ResourceID);
        
        /// <summary>RenderPictureResName (): I-Param: dWidth, I-Param: dHeight, I-Param: lInstance, I-Param: sResourceName</summary>
        [DispId(0x85)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void RenderPictureResName([In] int Width, [In] int Height, [In] int hInstance, [In, MarshalAs(UnmanagedType.BStr)] string ResourceName);
        
        /// <summary>DevEnum (), Return Value: Long</summary>
        [DispId(0x88)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int DevEnum();
        
        /// <summary>GetDevEntry (): I-Param: lIndex</summary>
        [DispId(0x89)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetDevEntry([In] int Index);
        
        /// <summary>DevEnumPaperBins (), Return Value: Long</summary>
        [DispId(0x9e)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int DevEnumPaperBins();
        
        /// <summary>GetDevPaperBinName (): I-Param: dIndex</summary>
        [DispId(0x9f)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetDevPaperBinName([In] int Index);
        
        /// <summary>GetDevPaperBinID (): I-Param: dIndex, Return Value: Long</summary>
        [DispId(160)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int GetDevPaperBinID([In] int Index);
        
        /// <summary>ReadPrinterSetup (): I-Param: sPrinterSetupFileName, Return Value: bool</summary>
        [DispId(0xb3)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool ReadPrinterSetup([In, MarshalAs(UnmanagedType.BStr)] string FileName);
        
        /// <summary>WritePrinterSetup (): I-Param: sPrinterSetupFileName, Return Value: bool</summary>
        [DispId(180)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool WritePrinterSetup([In, MarshalAs(UnmanagedType.BStr)] string FileName);
        
        /// <summary>DefineKey (): I-Param: dFunction, I-Param: dKeyCode, I-Param: dAddKeyCode1, I-Param: dAddKeyCode2</summary>
        [DispId(0xb5)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void DefineKey([In] int Function, [In] int KeyCode, [In] int AddKeyCode1, [In] int AddKeyCode2);
        
        /// <summary>SendKey (): I-Param: dVKey</summary>
        [DispId(0xb6)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SendKey([In] int VKey);
        
        /// <summary>DispatchAllMessages (), Return Value: bool</summary>
        [DispId(0xb7)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool DispatchAllMessages();
        
        /// <summary>WriteRTF (): I-Param: dLeft, I-Param: dTop, I-Param: dRight, I-Param: dBottom, I-Param: sText, Return Value: Long</summary>
        [DispId(0xba)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int WriteRTF([In] int Left, [In] int Top, [In] int Right, [In] int Bottom, [In, MarshalAs(UnmanagedType.BStr)] string Text);
        
        /// <summary>WriteBoxRTF (): I-Param: dLeft, I-Param: dTop, I-Param: dRight, I-Param: dBottom, I-Param: sText, Return Value: Long</summary>
        [DispId(0xbb)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int WriteBoxRTF([In] int Left, [In] int Top, [In] int Right, [In] int Bottom, [In, MarshalAs(UnmanagedType.BStr)] string Text);
        
        /// <summary>WriteRTFFile (): I-Param: dLeft, I-Param: dTop, I-Param: dRight, I-Param: dBottom, I-Param: sFileName, Return Value: Long</summary>
        [DispId(0xbc)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int WriteRTFFile([In] int Left, [In] int Top, [In] int Right, [In] int Bottom, [In, MarshalAs(UnmanagedType.BStr)] string FileName);
        
        /// <summary>WriteBoxRTFFile (): I-Param: dLeft, I-Param: dTop, I-Param: dRight, I-Param: dBottom, I-Param: sFileName, Return Value: Long</summary>
        [DispId(0xbd)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int WriteBoxRTFFile([In] int Left, [In] int Top, [In] int Right, [In] int Bottom, [In, MarshalAs(UnmanagedType.BStr)] string FileName);
        
        /// <summary>SetTab (): I-Param: lTabPosition, I-Param: dReserved</summary>
        [DispId(0xc5)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetTab([In] int TabPosition, [In] int Reserved);
        
        /// <summary>ClearTab (): I-Param: lTabPosition</summary>
        [DispId(0xc6)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ClearTab([In] int TabPosition);
        
        /// <summary>ClearAllTabs ()</summary>
        [DispId(0xc7)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ClearAllTabs();
        
        /// <summary>ResetParagraph ()</summary>
        [DispId(0xcb)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ResetParagraph();
        
        /// <summary>SetRTFFont (): I-Param: dID, I-Param: sName</summary>
        [DispId(0xcc)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetRTFFont([In] int ID, [In, MarshalAs(UnmanagedType.BStr)] string Name);
        
        /// <summary>SetRTFColor (): I-Param: dID, I-Param: lColor</summary>
        [DispId(0xcd)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetRTFColor([In] int ID, [In, ComAliasName("stdole.OLE_COLOR")] uint Color);
        
        /// <summary>RenderRTF (): I-Param: dLeft, I-Param: dTop, I-Param: dRight, I-Param: dBottom, I-Param: sText, Return Value: Short</summary>
        [DispId(0xce)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        short RenderRTF([In] int Left, [In] int Top, [In] int Right, [In] int Bottom, [In, MarshalAs(UnmanagedType.BStr)] string Text);
        
        /// <summary>RenderBoxRTF (): I-Param: dLeft, I-Param: dTop, I-Param: dRight, I-Param: dBottom, I-Param: sText, Return Value: Short</summary>
        [DispId(0xcf)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        short RenderBoxRTF([In] int Left, [In] int Top, [In] int Right, [In] int Bottom, [In, MarshalAs(UnmanagedType.BStr)] string Text);
        
        /// <summary>RenderRTFFile (): I-Param: dLeft, I-Param: dTop, I-Param: dRight, I-Param: dBottom, I-Param: sFileName, Return Value: Short</summary>
        [DispId(0xd0)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        short RenderRTFFile([In] int Left, [In] int Top, [In] int Right, [In] int Bottom, [In, MarshalAs(UnmanagedType.BStr)] string FileName);
        
        /// <summary>RenderBoxRTFFile (): I-Param: dLeft, I-Param: dTop, I-Param: dRight, I-Param: dBottom, I-Param: sFileName, Return Value: Short</summary>
        [DispId(0xd1)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        short RenderBoxRTFFile([In] int Left, [In] int Top, [In] int Right, [In] int Bottom, [In, MarshalAs(UnmanagedType.BStr)] string FileName);
        
        /// <summary>PictureExportPage (): I-Param: sFileName, I-Param: lPageNo</summary>
        [DispId(0xd5)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool PictureExportPage([In, MarshalAs(UnmanagedType.BStr)] string FileName, [In] int PageNo);
        
        /// <summary>PictureExport (): I-Param: sFileName, I-Param: lPageNo, I-Param: dLeft, I-Param: dTop, I-Param: dRight, I-Param: dBottom</summary>
        [DispId(0xd6)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool PictureExport([In, MarshalAs(UnmanagedType.BStr)] string FileName, [In] int PageNo, [In] int Left, [In] int Top, [In] int Right, [In] int Bottom);
        
        /// <summary>CreateUDO (): I-Param: dLeft, I-Param: dTop, I-Param: dRight, I-Param: dBottom, I-Param: lParam</summary>
        [DispId(0xd8)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void CreateUDO([In] int Left, [In] int Top, [In] int Right, [In] int Bottom, [In] int lParam);
        
        /// <summary>DevSendData (): I-Param: Data, Return Value: Long</summary>
        [DispId(233)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int DevSendData([In, MarshalAs(UnmanagedType.BStr)] string Data);
        
        /// <summary>AddMailReceiver (): Receiver, I-Param: lRecipientClass</summary>
        [DispId(0xf7)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void AddMailReceiver([In, MarshalAs(UnmanagedType.BStr)] string Receiver, [In] int RecipientClass);
        
        /// <summary>ClearMailReceivers ()</summary>
        [DispId(0xf8)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ClearMailReceivers();
        
        /// <summary>AddMailAttachment (): PathName, FileName</summary>
        [DispId(0xf9)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void AddMailAttachment([In, MarshalAs(UnmanagedType.BStr)] string PathName, [In, MarshalAs(UnmanagedType.BStr)] string FileName);
        
        /// <summary>ClearMailAttachments ()</summary>
        [DispId(250)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ClearMailAttachments();
        
        /// <summary>MailDoc (), Return Value: Long</summary>
        [DispId(0xfb)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int MailDoc();
        
        /// <summary>InitCharts (), Return Value: bool</summary>
        [DispId(0x114)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool InitCharts();
        
        /// <summary>ChartDataCreate (): I-Param: lColumns, I-Param: lRows, Return Value: Long</summary>
        [DispId(0x115)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int ChartDataCreate([In] int Columns, [In] int Rows);
        
        /// <summary>ChartDataAddRow (): I-Param: hData</summary>
        [DispId(0x116)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ChartDataAddRow([In] int hData);
        
        /// <summary>ChartDataAddColumn (): I-Param: hData</summary>
        [DispId(0x117)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ChartDataAddColumn([In] int hData);
        
        /// <summary>ChartDataAddValue (): I-Param: hData, I-Param: lColumn, I-Param: dValue</summary>
        [DispId(280)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ChartDataAddValue([In] int hData, [In] int Column, [In] double Value);
        
        /// <summary>ChartDataAddGap (): I-Param: hData, I-Param: lColumn</summary>
        [DispId(0x119)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ChartDataAddGap([In] int hData, [In] int Column);
        
        /// <summary>ChartDataAddLegend (): I-Param: hData, I-Param: sLegend</summary>
        [DispId(0x11a)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ChartDataAddLegend([In] int hData, [In, MarshalAs(UnmanagedType.BStr)] string Legend);
        
        /// <summary>ChartDataAddXLabel (): I-Param: hData, I-Param: sXLabel</summary>
        [DispId(0x11b)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ChartDataAddXLabel([In] int hData, [In, MarshalAs(UnmanagedType.BStr)] string XLabel);
        
        /// <summary>ChartDataAddYLabel (): I-Param: hData, I-Param: sYLabel</summary>
        [DispId(0x11c)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ChartDataAddYLabel([In] int hData, [In, MarshalAs(UnmanagedType.BStr)] string YLabel);
        
        /// <summary>ChartDataSetXAxisTitle (): I-Param: hData, I-Param: sXAxisTitle</summary>
        [DispId(0x11d)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ChartDataSetXAxisTitle([In] int hData, [In, MarshalAs(UnmanagedType.BStr)] string XAxisTitle);
        
        /// <summary>ChartDataSetYAxisTitle (): I-Param: hData, I-Param: sYAxisTitle</summary>
        [DispId(0x11e)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ChartDataSetYAxisTitle([In] int hData, [In, MarshalAs(UnmanagedType.BStr)] string YAxisTitle);
        
        /// <summary>ChartDataSetColor (): I-Param: hData, I-Param: lColumn, I-Param: lColor</summary>
        [DispId(0x11f)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ChartDataSetColor([In] int hData, [In] int Column, [In, ComAliasName("stdole.OLE_COLOR")] uint Color);
        
        /// <summary>ChartDataSetLineStyle (): I-Param: hData, I-Param: lColumn, I-Param: wLineStyle</summary>
        [DispId(0x120)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ChartDataSetLineStyle([In] int hData, [In] int Column, [In] short LineStyle);
        
        /// <summary>ChartDataSetHatchStyle (): I-Param: hData, I-Param: lColumn, I-Param: dHatchStyle</summary>
        [DispId(0x121)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ChartDataSetHatchStyle([In] int hData, [In] int Column, [In] short HatchStyle);
        
        /// <summary>ChartDataSetPointType (): I-Param: hData, I-Param: lColumn, I-Param: lPointType</summary>
        [DispId(290)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ChartDataSetPointType([In] int hData, [In] int Column, [In] int PointType);
        
        /// <summary>ChartDataSetMaximum (): I-Param: hData, I-Param: dMaximum</summary>
        [DispId(0x123)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ChartDataSetMaximum([In] int hData, [In] double Maximum);
        
        /// <summary>ChartDataSetMinimum (): I-Param: hData, I-Param: dMinimum</summary>
        [DispId(0x124)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ChartDataSetMinimum([In] int hData, [In] double Minimum);
        
        /// <summary>SetChartYAutoGridStep ()</summary>
        [DispId(0x12e)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetChartYAutoGridStep();
        
        /// <summary>Chart (): I-Param: dLeft, I-Param: dTop, I-Param: dRight, I-Param: dBottom, I-Param: hData, I-Param: wChartType</summary>
        [DispId(0x13a)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Chart([In] int Left, [In] int Top, [In] int Right, [In] int Bottom, [In] int hData, [In] short ChartType);
        
        /// <summary>ClosePreview ()</summary>
        [DispId(0x13d)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ClosePreview();
        
        /// <summary>SetFocus ()</summary>
        [DispId(350)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetFocus();
        
        /// <summary>VpeSetFocus ()</summary>
        [DispId(0x15f)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void VpeSetFocus();
        
        /// <summary>SetDefaultPictureDPI (): I-Param: wDPI_X, I-Param: wDPI_Y</summary>
        [DispId(0x160)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetDefaultPictureDPI([In] short DPI_X, [In] short DPI_Y);
        
        /// <summary>SetFont (): I-Param: sName, I-Param: wSize</summary>
        [DispId(0x168)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetFont([In, MarshalAs(UnmanagedType.BStr)] string Name, [In] short Size);
        
        /// <summary>RegisterCtl3D (): I-Param: hInstance, Return Value: Long</summary>
        [DispId(0x169)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int RegisterCtl3D([In] int hInstance);
        
        /// <summary>UnregisterCtl3D (): I-Param: hInstance</summary>
        [DispId(0x16a)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void UnregisterCtl3D([In] int hInstance);
        
        /// <summary>SetFontControl (): FontName, SubstFontName, I-Param: bDoEmbed, I-Param: bDoSubset</summary>
        [DispId(0x21a)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetFontControl([In, MarshalAs(UnmanagedType.BStr)] string FontName, [In, MarshalAs(UnmanagedType.BStr)] string SubstFontName, [In] bool DoEmbed, [In] bool DoSubset);
        
        /// <summary>ResetFontControl ()</summary>
        [DispId(0x21b)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ResetFontControl();
        
        /// <summary>PurgeFontCache ()</summary>
        [DispId(0x227)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void PurgeFontCache();
        
        /// <summary>SetBookmarkDestination (): eBookmarkDestination, dLeft, dTop, dRight, dBottom, dZoomFactor</summary>
        [DispId(0x229)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetBookmarkDestination([In] int BookmarkDestination, [In] int Left, [In] int Top, [In] int Right, [In] int Bottom, [In] double ZoomFactor);
        
        /// <summary>AddBookmark (): dParent, Title, Return Value: Long</summary>
        [DispId(0x22c)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int AddBookmark([In] int Parent, [In, MarshalAs(UnmanagedType.BStr)] string Title);
        
        /// <summary>ExtIntDA (): I-Param: dI, I-Param: dS, Return Value: Long</summary>
        [DispId(0x22d)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int ExtIntDA([In] int i, [In] int s);
        
        /// <summary>RemovePage ()</summary>
        [DispId(0x401)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void RemovePage();
        
        /// <summary>InsertPage ()</summary>
        [DispId(0x402)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void InsertPage();
        
        /// <summary>FormField (): I-Param: dLeft, I-Param: dTop, I-Param: dRight, I-Param: dBottom, Text, Return Value: Long</summary>
        [DispId(0x3ed)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int FormField([In] int Left, [In] int Top, [In] int Right, [In] int Bottom, [In, MarshalAs(UnmanagedType.BStr)] string Text);
        
        /// <summary>RenderFormField (): I-Param: dLeft, I-Param: dTop, I-Param: dRight, I-Param: dBottom, Text, Return Value: Long</summary>
        [DispId(0x3ee)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int RenderFormField([In] int Left, [In] int Top, [In] int Right, [In] int Bottom, [In, MarshalAs(UnmanagedType.BStr)] string Text);
        
        /// <summary>ClearPage ()</summary>
        [DispId(0x3fa)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ClearPage();
        
        /// <summary>SetFocusToFirstControl (), Return Value: bool</summary>
        [DispId(0x7d8)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool SetFocusToFirstControl();
    }
}
