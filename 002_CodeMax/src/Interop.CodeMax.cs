/*
 * Forwards each event of the ICodeMaxEvents interface to an optional delegate held in a public
 * field of ICodeMaxEvents_SinkHelper. Whoever creates the sink assigns the delegates it cares
 * about; every interface method checks its own field and, if it is null, returns without doing
 * anything. Events that carry a ref cancel flag hand it to the delegate as an out argument, so the
 * handler's value is what the caller sees afterwards. The integer cookie field is shared state
 * that the class itself only initialises.
 */
namespace CodeMax
{
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;
    using System.Security.Permissions;

    /// <summary>
    /// ClassInterfaceType.None stops COM interop from generating a class interface, so COM clients
    /// reach this object only through the interfaces it implements, here ICodeMaxEvents.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    internal sealed class ICodeMaxEvents_SinkHelper : ICodeMaxEvents
    {
        /// <summary>
        /// Each delegate field serves exactly one interface method below, and null means that event
        /// has no listener. The fields are public so the owner can set or replace them directly.
        /// </summary>
        public ICodeMaxEvents_FindWrappedEventHandler m_FindWrappedDelegate;
        public ICodeMaxEvents_OvertypeChangeEventHandler m_OvertypeChangeDelegate;
        public ICodeMaxEvents_MouseUpEventHandler m_MouseUpDelegate;
        public ICodeMaxEvents_MouseMoveEventHandler m_MouseMoveDelegate;
        public ICodeMaxEvents_MouseDownEventHandler m_MouseDownDelegate;
        public ICodeMaxEvents_KeyPressEventHandler m_KeyPressDelegate;
        public ICodeMaxEvents_KeyUpEventHandler m_KeyUpDelegate;
        public ICodeMaxEvents_KeyDownEventHandler m_KeyDownDelegate;
        public ICodeMaxEvents_RegisteredCmdEventHandler m_RegisteredCmdDelegate;
        public ICodeMaxEvents_CmdFailureEventHandler m_CmdFailureDelegate;
        public ICodeMaxEvents_DeleteLineEventHandler m_DeleteLineDelegate;
        public ICodeMaxEvents_RClickEventHandler m_RClickDelegate;
        public ICodeMaxEvents_ReturnEventHandler m_ReturnDelegate;
        public ICodeMaxEvents_RDblClickEventHandler m_RDblClickDelegate;
        public ICodeMaxEvents_DblClickEventHandler m_DblClickDelegate;
        public ICodeMaxEvents_ClickEventHandler m_ClickDelegate;
        public ICodeMaxEvents_KillFocusEventHandler m_KillFocusDelegate;
        public ICodeMaxEvents_SetFocusEventHandler m_SetFocusDelegate;
        public ICodeMaxEvents_DestroyEventHandler m_DestroyDelegate;
        public ICodeMaxEvents_CreateEventHandler m_CreateDelegate;
        public ICodeMaxEvents_PropsChangeEventHandler m_PropsChangeDelegate;
        public ICodeMaxEvents_ShowPropsEventHandler m_ShowPropsDelegate;
        public ICodeMaxEvents_ModifiedChangeEventHandler m_ModifiedChangeDelegate;
        public ICodeMaxEvents_ViewChangeEventHandler m_ViewChangeDelegate;
        public ICodeMaxEvents_SelChangeEventHandler m_SelChangeDelegate;
        public ICodeMaxEvents_VScrollEventHandler m_VScrollDelegate;
        public ICodeMaxEvents_HScrollEventHandler m_HScrollDelegate;
        public ICodeMaxEvents_ChangeEventHandler m_ChangeDelegate;
        /// <summary>
        /// Starts at 0 from the constructor, and nothing else in this class reads or changes it.
        /// </summary>
        public int m_dwCookie;

        #region ICodeMaxEvents Members

        /// <summary>
        /// The caller's ref cancel is passed as an out argument, so the handler must assign it and
        /// cannot read the value that came in. With no handler, cancel is left exactly as the
        /// caller passed it. If the delegate is a combined multicast delegate, every target writes
        /// to the same variable, so the last one to run decides the result.
        /// </summary>
        public void FindWrapped(CodeMax control, cmCommand command, bool isFindPrevious, ref bool cancel)
        {
            if (null != m_FindWrappedDelegate) { m_FindWrappedDelegate(control, command, isFindPrevious, out cancel); return; }
        }

        /// <summary>
        /// Notification only: no cancel flag, and the control is the only argument.
        /// </summary>
        public void OvertypeChange(CodeMax control)
        {
            if (null != m_OvertypeChangeDelegate) { m_OvertypeChangeDelegate(control); return; }
        }

        /// <summary>
        /// The button, shift and coordinate values pass through unchanged. The handler's out value
        /// for cancel becomes the result, following the same pattern as FindWrapped.
        /// </summary>
        public void MouseUp(CodeMax control, int button, int shift, int x, int y, ref bool cancel)
        {
            if (null != m_MouseUpDelegate) { m_MouseUpDelegate(control, button, shift, x, y, out cancel); return; }
        }

        public void MouseMove(CodeMax control, int button, int shift, int x, int y, ref bool cancel)
        {
            if (null != m_MouseMoveDelegate) { m_MouseMoveDelegate(control, button, shift, x, y, out cancel); return; }
        }

        public void MouseDown(CodeMax control, int button, int shift, int x, int y, ref bool cancel)
        {
            if (null != m_MouseDownDelegate) { m_MouseDownDelegate(control, button, shift, x, y, out cancel); return; }
        }

        /// <summary>
        /// keyAscii and modifiers are forwarded as received, and cancel takes whatever the handler
        /// assigns.
        /// </summary>
        public void KeyPress(CodeMax control, int keyAscii, int modifiers, ref bool cancel)
        {
            if (null != m_KeyPressDelegate) { m_KeyPressDelegate(control, keyAscii, modifiers, out cancel); return; }
        }

        public void KeyUp(CodeMax control, int keyCode, int shift, ref bool cancel)
        {
            if (null != m_KeyUpDelegate) { m_KeyUpDelegate(control, keyCode, shift, out cancel); return; }
        }

        /// <summary>
        /// KeyDown names its second integer modifiers, while KeyUp names it shift. Both are passed
        /// through untouched, and this class does not interpret them.
        /// </summary>
        public void KeyDown(CodeMax control, int keyCode, int modifiers, ref bool cancel)
        {
            if (null != m_KeyDownDelegate) { m_KeyDownDelegate(control, keyCode, modifiers, out cancel); return; }
        }

        /// <summary>
        /// Unlike CmdFailure, this event gives the handler no way to cancel, so the delegate only
        /// receives the control and the command.
        /// </summary>
        public void RegisteredCmd(CodeMax control, cmCommand command)
        {
            if (null != m_RegisteredCmdDelegate) { m_RegisteredCmdDelegate(control, command); return; }
        }

        /// <summary>
        /// Both the failed command and its error code reach the handler, and its out value for
        /// cancel is written back to the caller's flag.
        /// </summary>
        public void CmdFailure(CodeMax control, cmCommand command, cmCommandErr commandError, ref bool cancel)
        {
            if (null != m_CmdFailureDelegate) { m_CmdFailureDelegate(control, command, commandError, out cancel); return; }
        }

        /// <summary>
        /// type and index are forwarded unchanged, and there is no cancel flag to set.
        /// </summary>
        public void DeleteLine(CodeMax control, int type, int index)
        {
            if (null != m_DeleteLineDelegate) { m_DeleteLineDelegate(control, type, index); return; }
        }

        /// <summary>
        /// RClick, Return, DblClick and Click share one shape: the control plus a cancel flag that
        /// the handler must set when one is attached.
        /// </summary>
        public void RClick(CodeMax control, ref bool cancel)
        {
            if (null != m_RClickDelegate) { m_RClickDelegate(control, out cancel); return; }
        }

        public void Return(CodeMax control, ref bool cancel)
        {
            if (null != m_ReturnDelegate) { m_ReturnDelegate(control, out cancel); return; }
        }

        /// <summary>
        /// Unlike DblClick, the right double-click event has no cancel parameter, so its delegate
        /// takes only the control.
        /// </summary>
        public void RDblClick(CodeMax control)
        {
            if (null != m_RDblClickDelegate) { m_RDblClickDelegate(control); return; }
        }

        public void DblClick(CodeMax control, ref bool cancel)
        {
            if (null != m_DblClickDelegate) { m_DblClickDelegate(control, out cancel); return; }
        }

        public void Click(CodeMax control, ref bool cancel)
        {
            if (null != m_ClickDelegate) { m_ClickDelegate(control, out cancel); return; }
        }

        public void KillFocus(CodeMax control)
        {
            if (null != m_KillFocusDelegate) { m_KillFocusDelegate(control); return; }
        }

        public void SetFocus(CodeMax control)
        {
            if (null != m_SetFocusDelegate) { m_SetFocusDelegate(control); return; }
        }

        public void Destroy(CodeMax control)
        {
            if (null != m_DestroyDelegate) { m_DestroyDelegate(control); return; }
        }

        public void Create(CodeMax control)
        {
            if (null != m_CreateDelegate) { m_CreateDelegate(control); return; }
        }

        public void PropsChange(CodeMax control)
        {
            if (null != m_PropsChangeDelegate) { m_PropsChangeDelegate(control); return; }
        }

        /// <summary>
        /// ShowProps is the only property-related event with a cancel flag. PropsChange below is a
        /// plain notification.
        /// </summary>
        public void ShowProps(CodeMax control, ref bool cancel)
        {
            if (null != m_ShowPropsDelegate) { m_ShowPropsDelegate(control, out cancel); return; }
        }

        public void ModifiedChange(CodeMax control)
        {
            if (null != m_ModifiedChangeDelegate) { m_ModifiedChangeDelegate(control); return; }
        }

        public void ViewChange(CodeMax control)
        {
            if (null != m_ViewChangeDelegate) { m_ViewChangeDelegate(control); return; }
        }

        public void SelChange(CodeMax control)
        {
            if (null != m_SelChangeDelegate) { m_SelChangeDelegate(control); return; }
        }

        public void VScroll(CodeMax control)
        {
            if (null != m_VScrollDelegate) { m_VScrollDelegate(control); return; }
        }

        public void HScroll(CodeMax control)
        {
            if (null != m_HScrollDelegate) { m_HScrollDelegate(control); return; }
        }

        /// <summary>
        /// This is the last event method, and like the other notification-only events it does
        /// nothing when no Change delegate is set.
        /// </summary>
        public void Change(CodeMax control)
        {
            if (null != m_ChangeDelegate) { m_ChangeDelegate(control); return; }
        }

        #endregion

        /// <summary>
        /// Being internal, this constructor can only be called from within the same assembly. It
        /// leaves every delegate field null and the cookie at 0, so each event is a no-op until its
        /// field is assigned.
        /// </summary>
        internal ICodeMaxEvents_SinkHelper()
        {
            m_dwCookie = 0;
            m_FindWrappedDelegate = null;
            m_OvertypeChangeDelegate = null;
            m_MouseUpDelegate = null;
            m_MouseMoveDelegate = null;
            m_MouseDownDelegate = null;
            m_KeyPressDelegate = null;
            m_KeyUpDelegate = null;
            m_KeyDownDelegate = null;
            m_RegisteredCmdDelegate = null;
            m_CmdFailureDelegate = null;
            m_DeleteLineDelegate = null;
            m_RClickDelegate = null;
            m_ReturnDelegate = null;
            m_RDblClickDelegate = null;
            m_DblClickDelegate = null;
            m_ClickDelegate = null;
            m_KillFocusDelegate = null;
            m_SetFocusDelegate = null;
            m_DestroyDelegate = null;
            m_CreateDelegate = null;
            m_PropsChangeDelegate = null;
            m_ShowPropsDelegate = null;
            m_ModifiedChangeDelegate = null;
            m_ViewChangeDelegate = null;
            m_SelChangeDelegate = null;
            m_VScrollDelegate = null;
            m_HScrollDelegate = null;
            m_ChangeDelegate = null;
        }
    }
}
