/*
 * Declares the CodeMax control's interop surface as bare types: empty interfaces for the control,
 * its globals and the objects it exchanges, empty enums for its codes, an event interface, and one
 * delegate per event. Events run from the control into ICodeMaxEvents methods, where cancel flags
 * are ref parameters, then on into the matching delegates, where cancel becomes an out parameter.
 * No type here holds state or needs calls in a set order.
 */
namespace CodeMax
{
    // Types the interop declarations in Interop.CodeMax.cs, .2.cs and .3.cs use, with only the members they use.

    // Coclass interfaces, implemented by CodeMaxClass and GlobalsClass.
    public interface CodeMax : ICodeMax, ICodeMaxEvents_Event { }

    public interface IGlobals { }

    /// <summary>
    /// Globals adds nothing to IGlobals, so any Globals value can be passed where an IGlobals is
    /// expected without a cast.
    /// </summary>
    public interface Globals : IGlobals { }

    // Objects the control passes in and out of its methods.
    public interface Position { }

    /// <summary>
    /// Like Position, these declare no members, so code holding one can only pass it along or cast
    /// it to another interface.
    /// </summary>
    public interface Range { }

    public interface Rect { }

    public interface Language { }

    public interface HotKey { }

    /// <summary>
    /// With no named members, a cmCommand value can only come from an integer cast, and
    /// default(cmCommand) is zero. The other cm enums below behave the same way, so any comparison
    /// against them needs cast constants.
    /// </summary>
    public enum cmCommand { }

    public enum cmCommandErr { }

    public enum cmColorItem { }

    public enum cmHitTestCode { }

    public enum cmFontStyle { }

    public enum cmFontStyleItem { }

    // The control's event source interface, implemented by ICodeMaxEvents_SinkHelper.
    public interface ICodeMaxEvents
    {
        /// <summary>
        /// Each method receives the raising control first, so one sink can serve several controls.
        /// A ref cancel lets an implementation read the flag the control passed in and also set it,
        /// while isFindPrevious is passed by value and stays one-way.
        /// </summary>
        void FindWrapped(CodeMax control, cmCommand command, bool isFindPrevious, ref bool cancel);
        void OvertypeChange(CodeMax control);
        void MouseUp(CodeMax control, int button, int shift, int x, int y, ref bool cancel);
        void MouseMove(CodeMax control, int button, int shift, int x, int y, ref bool cancel);
        void MouseDown(CodeMax control, int button, int shift, int x, int y, ref bool cancel);
        void KeyPress(CodeMax control, int keyAscii, int modifiers, ref bool cancel);
        void KeyUp(CodeMax control, int keyCode, int shift, ref bool cancel);
        void KeyDown(CodeMax control, int keyCode, int modifiers, ref bool cancel);
        void RegisteredCmd(CodeMax control, cmCommand command);
        void CmdFailure(CodeMax control, cmCommand command, cmCommandErr commandError, ref bool cancel);
        void DeleteLine(CodeMax control, int type, int index);
        void RClick(CodeMax control, ref bool cancel);
        void Return(CodeMax control, ref bool cancel);
        void RDblClick(CodeMax control);
        void DblClick(CodeMax control, ref bool cancel);
        void Click(CodeMax control, ref bool cancel);
        void KillFocus(CodeMax control);
        void SetFocus(CodeMax control);
        void Destroy(CodeMax control);
        void Create(CodeMax control);
        void PropsChange(CodeMax control);
        void ShowProps(CodeMax control, ref bool cancel);
        void ModifiedChange(CodeMax control);
        void ViewChange(CodeMax control);
        void SelChange(CodeMax control);
        void VScroll(CodeMax control);
        void HScroll(CodeMax control);
        void Change(CodeMax control);
    }

    /// <summary>
    /// Being empty, this interface adds no members to CodeMax.
    /// </summary>
    public interface ICodeMaxEvents_Event { }

    // Handlers the sink helper calls, one for each event.
    public delegate void ICodeMaxEvents_FindWrappedEventHandler(CodeMax control, cmCommand command, bool isFindPrevious, out bool cancel);
    public delegate void ICodeMaxEvents_OvertypeChangeEventHandler(CodeMax control);
    public delegate void ICodeMaxEvents_MouseUpEventHandler(CodeMax control, int button, int shift, int x, int y, out bool cancel);
    public delegate void ICodeMaxEvents_MouseMoveEventHandler(CodeMax control, int button, int shift, int x, int y, out bool cancel);
    public delegate void ICodeMaxEvents_MouseDownEventHandler(CodeMax control, int button, int shift, int x, int y, out bool cancel);
    public delegate void ICodeMaxEvents_KeyPressEventHandler(CodeMax control, int keyAscii, int modifiers, out bool cancel);
    public delegate void ICodeMaxEvents_KeyUpEventHandler(CodeMax control, int keyCode, int shift, out bool cancel);
    public delegate void ICodeMaxEvents_KeyDownEventHandler(CodeMax control, int keyCode, int modifiers, out bool cancel);
    public delegate void ICodeMaxEvents_RegisteredCmdEventHandler(CodeMax control, cmCommand command);
    public delegate void ICodeMaxEvents_CmdFailureEventHandler(CodeMax control, cmCommand command, cmCommandErr commandError, out bool cancel);
    /// <summary>
    /// DeleteLine has no cancel parameter, so its handler has no way to send a cancellation back.
    /// </summary>
    public delegate void ICodeMaxEvents_DeleteLineEventHandler(CodeMax control, int type, int index);
    public delegate void ICodeMaxEvents_RClickEventHandler(CodeMax control, out bool cancel);
    public delegate void ICodeMaxEvents_ReturnEventHandler(CodeMax control, out bool cancel);
    public delegate void ICodeMaxEvents_RDblClickEventHandler(CodeMax control);
    public delegate void ICodeMaxEvents_DblClickEventHandler(CodeMax control, out bool cancel);
    public delegate void ICodeMaxEvents_ClickEventHandler(CodeMax control, out bool cancel);
    public delegate void ICodeMaxEvents_KillFocusEventHandler(CodeMax control);
    public delegate void ICodeMaxEvents_SetFocusEventHandler(CodeMax control);
    public delegate void ICodeMaxEvents_DestroyEventHandler(CodeMax control);
    public delegate void ICodeMaxEvents_CreateEventHandler(CodeMax control);
    public delegate void ICodeMaxEvents_PropsChangeEventHandler(CodeMax control);
    public delegate void ICodeMaxEvents_ShowPropsEventHandler(CodeMax control, out bool cancel);
    public delegate void ICodeMaxEvents_ModifiedChangeEventHandler(CodeMax control);
    public delegate void ICodeMaxEvents_ViewChangeEventHandler(CodeMax control);
    public delegate void ICodeMaxEvents_SelChangeEventHandler(CodeMax control);
    public delegate void ICodeMaxEvents_VScrollEventHandler(CodeMax control);
    public delegate void ICodeMaxEvents_HScrollEventHandler(CodeMax control);
    /// <summary>
    /// Like each handler without a cancel parameter, it returns nothing, so no value flows back
    /// from the handler to the sink.
    /// </summary>
    public delegate void ICodeMaxEvents_ChangeEventHandler(CodeMax control);
}
