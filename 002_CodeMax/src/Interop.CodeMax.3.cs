/*
 * Declares the COM interface through which managed code drives a text editor control. Each method
 * is bound to a member of the COM object by its dispatch id. Strings cross as BSTRs, positions,
 * ranges and rectangles as interface pointers, and enum arguments as 32-bit integers. Position and
 * Range objects returned by GetSel or GetSelFromPoint can be passed back to SetSel, InsertText,
 * ReplaceText or PosFromChar. Because the interface is ComImport, the runtime supplies no
 * implementation: callers get it by casting an existing COM object.
 */
namespace CodeMax
{
    using System.Runtime.InteropServices;
    using System.Reflection;
    
    
    /// <summary>
    /// The Guid must equal the COM interface identifier, because a cast to this interface is
    /// resolved by QueryInterface with that value; changing it makes the cast fail at run time.
    /// </summary>
    [DefaultMemberAttribute("ColorSyntax")]
    [TypeLibTypeAttribute(((short)(4160)))]
    [GuidAttribute("ECEDB95A-AC41-11D2-AB20-000000000000")]
    [ComImport()]
    public interface ICodeMax
    {
        
        /// <summary>
        /// The font is passed as the stdole IFontDisp interface, not a System.Drawing.Font, so a
        /// managed font must be converted before calling.
        /// </summary>
        [DispIdAttribute(-512)]
        void let_Font([In()] [MarshalAs(UnmanagedType.Interface)] [ComAliasName("stdole.IFontDisp")] stdole.IFontDisp ppFont);

        /// <summary>
        /// The Position argument is an interface pointer owned by the COM side, and the word comes
        /// back as a BSTR marshalled into a managed string.
        /// </summary>
        [DispIdAttribute(35)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetWord([In()] [MarshalAs(UnmanagedType.Interface)] Position Pos);

        /// <summary>
        /// The bLogical flag is forwarded unchanged, so the returned length depends on how the
        /// control interprets it.
        /// </summary>
        [DispIdAttribute(36)]
        int GetWordLength([In()] [MarshalAs(UnmanagedType.Interface)] Position Pos, [In()] bool bLogical);

        /// <summary>
        /// lView selects which view of the control is queried; SetTopIndex takes the same view
        /// index plus a line index.
        /// </summary>
        [DispIdAttribute(37)]
        int GetTopIndex([In()] int lView);

        [DispIdAttribute(38)]
        void SetTopIndex([In()] int lView, [In()] int lLine);

        /// <summary>
        /// bNormalized is passed straight through; the returned Range can be handed back to SetSel
        /// or ReplaceText.
        /// </summary>
        [DispIdAttribute(39)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Range GetSel([In()] bool bNormalized);

        [DispIdAttribute(40)]
        void SetSel([In()] [MarshalAs(UnmanagedType.Interface)] Range Sel, [In()] bool bMakeVisible);

        [DispIdAttribute(41)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Position GetSelFromPoint([In()] int lxClientPos, [In()] int lyClientPos);

        [DispIdAttribute(42)]
        int GetVisibleLineCount([In()] int lView, [In()] bool bFullyVisible);

        [DispIdAttribute(43)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetLine([In()] int lLine);

        [DispIdAttribute(44)]
        int GetLineLength([In()] int lLine);

        /// <summary>
        /// Colours are OLE_COLOR values carried as uint rather than System.Drawing.Color;
        /// ColorTranslator.ToOle and FromOle convert between the two.
        /// </summary>
        [DispIdAttribute(45)]
        void SetColor([In()] [MarshalAs(UnmanagedType.I4)] cmColorItem lColorItem, [In()] [ComAliasName("stdole.OLE_COLOR")] uint crColor);

        [DispIdAttribute(46)]
        [return: ComAliasName("stdole.OLE_COLOR")]
        uint GetColor([In()] [MarshalAs(UnmanagedType.I4)] cmColorItem lColorItem);

        [DispIdAttribute(47)]
        void OpenFile([In()] [MarshalAs(UnmanagedType.BStr)] string strFileName);

        [DispIdAttribute(48)]
        void SaveFile([In()] [MarshalAs(UnmanagedType.BStr)] string strFileName, [In()] bool bClearUndo);

        [DispIdAttribute(49)]
        void InsertFile([In()] [MarshalAs(UnmanagedType.BStr)] string strFileName, [In()] [MarshalAs(UnmanagedType.Interface)] Position InsertPos);

        [DispIdAttribute(50)]
        void InsertText([In()] [MarshalAs(UnmanagedType.BStr)] string strText, [In()] [MarshalAs(UnmanagedType.Interface)] Position InsertPos);

        [DispIdAttribute(51)]
        void ReplaceText([In()] [MarshalAs(UnmanagedType.BStr)] string strText, [In()] [MarshalAs(UnmanagedType.Interface)] Range Range);

        /// <summary>
        /// The hit-test code is the return value, and the view that was hit comes back separately
        /// through plView.
        /// </summary>
        [DispIdAttribute(52)]
        [return: MarshalAs(UnmanagedType.I4)]
        cmHitTestCode HitTest([In()] int lxClientPos, [In()] int lyClientPos, out int plView);

        [DispIdAttribute(53)]
        void AddText([In()] [MarshalAs(UnmanagedType.BStr)] string strText);

        [DispIdAttribute(54)]
        void DeleteLine([In()] int lLine);

        [DispIdAttribute(55)]
        void InsertLine([In()] int lLine, [In()] [MarshalAs(UnmanagedType.BStr)] string strLine);

        [DispIdAttribute(56)]
        void SelectLine([In()] int lLine, [In()] bool bMakeVisible);

        [DispIdAttribute(57)]
        void DeleteSel();

        [DispIdAttribute(58)]
        void ReplaceSel([In()] [MarshalAs(UnmanagedType.BStr)] string strText);

        /// <summary>
        /// CmdData is marked optional and marshalled as a VARIANT, so any command-specific argument
        /// must be a type that can be converted to a VARIANT.
        /// </summary>
        [DispIdAttribute(59)]
        void ExecuteCmd([In()] [MarshalAs(UnmanagedType.I4)] cmCommand lCommand, [Optional()] [In()] [MarshalAs(UnmanagedType.Struct)] object CmdData);

        [DispIdAttribute(60)]
        bool CanUndo();

        [DispIdAttribute(61)]
        bool CanRedo();

        [DispIdAttribute(62)]
        bool CanCut();

        [DispIdAttribute(63)]
        bool CanCopy();

        [DispIdAttribute(64)]
        bool CanPaste();

        [DispIdAttribute(65)]
        void Undo();

        [DispIdAttribute(66)]
        void Redo();

        [DispIdAttribute(67)]
        void Cut();

        [DispIdAttribute(68)]
        void Copy();

        [DispIdAttribute(69)]
        void Paste();

        [DispIdAttribute(70)]
        void ClearUndoBuffer();

        [DispIdAttribute(71)]
        bool IsRecordingMacro();

        [DispIdAttribute(72)]
        bool IsPlayingMacro();

        /// <summary>
        /// The window handle is declared as a 32-bit int, so the caller must convert its handle to
        /// that width.
        /// </summary>
        [DispIdAttribute(73)]
        void SetDlgParent([In()] int lhWnd);

        [DispIdAttribute(76)]
        void SetFontStyle([In()] [MarshalAs(UnmanagedType.I4)] cmFontStyleItem lFontStyleItem, [In()] [MarshalAs(UnmanagedType.I4)] cmFontStyle byFontStyle);

        [DispIdAttribute(77)]
        [return: MarshalAs(UnmanagedType.I4)]
        cmFontStyle GetFontStyle([In()] [MarshalAs(UnmanagedType.I4)] cmFontStyleItem lFontStyleItem);

        [DispIdAttribute(79)]
        void SetItemData([In()] int lLine, [In()] int lData);

        [DispIdAttribute(80)]
        int GetItemData([In()] int lLine);

        [DispIdAttribute(81)]
        void SetLineStyle([In()] int lLine, [In()] int lStyle);

        [DispIdAttribute(82)]
        int GetLineStyle([In()] int lLine);

        [DispIdAttribute(83)]
        void SetBookmark([In()] int lLine, [In()] bool bVal);

        [DispIdAttribute(84)]
        bool GetBookmark([In()] int lLine);

        /// <summary>
        /// Line lists cross as SAFEARRAYs through System.Array, passed by ref here and returned
        /// through out in GetAllBookmarks.
        /// </summary>
        [DispIdAttribute(85)]
        void SetAllBookmarks([In()] ref System.Array Lines);

        [DispIdAttribute(86)]
        void GetAllBookmarks(out System.Array Lines);

        [DispIdAttribute(90)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Rect PosFromChar([In()] [MarshalAs(UnmanagedType.Interface)] Position pPos);

        [DispIdAttribute(94)]
        void SetDivider([In()] int lLine, [In()] bool bVal);

        [DispIdAttribute(95)]
        bool GetDivider([In()] int lLine);

        /// <summary>
        /// The margin images for a line are carried as one byte, passed through unchanged.
        /// </summary>
        [DispIdAttribute(97)]
        void SetMarginImages([In()] int lLine, [In()] byte byImages);

        [DispIdAttribute(98)]
        byte GetMarginImages([In()] int lLine);

        /// <summary>
        /// The image list is passed as a plain IDispatch object, so no managed type checking
        /// happens on it.
        /// </summary>
        [DispIdAttribute(100)]
        void let_ImageList([In()] [MarshalAs(UnmanagedType.IDispatch)] object ppImageList);

        [DispIdAttribute(-552)]
        [TypeLibFuncAttribute(((short)(64)))]
        void AboutBox();

        /// <summary>
        /// Both the device context and the flags are 32-bit ints passed through unchanged.
        /// </summary>
        [DispIdAttribute(101)]
        void PrintContents(int hDC, int lFlags);

        [DispIdAttribute(102)]
        void SetCaretPos([In()] int lLine, [In()] int lCol);

        /// <summary>
        /// Both column conversions take a line index along with the column, so the line must be
        /// supplied for each conversion.
        /// </summary>
        [DispIdAttribute(106)]
        int ViewColToBufferCol([In()] int lLine, [In()] int lViewCol);

        [DispIdAttribute(107)]
        int BufferColToViewCol([In()] int lLine, [In()] int lBuffCol);
    }
}
