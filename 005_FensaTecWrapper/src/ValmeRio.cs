/*
 * Declares managed bindings for COM types so .NET code can create and call them. Each extern
 * member binds to a COM object, which is created from the class's Guid. Calls go through the dual
 * interfaces IActiveFormX and ICRMFileBlock. Events go the other way. The COM object calls
 * IActiveFormXEvents on a IActiveFormXEvents_SinkHelper instance, and the sink passes each call on
 * to whatever delegate is stored in the matching field. BlockMode is a plain enum with explicit
 * values and no behaviour.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace FensaTec.Wrapper
{
    /// <summary>
    /// The ComSourceInterfaces string is a list of event interface names, each ending in a null
    /// character, with a second null closing the list. Here it names only IActiveFormXEvents.
    /// ClassInterfaceType.None means no class interface is generated, so COM reaches the members
    /// only through the implemented interfaces.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FCanCreate | TypeLibTypeFlags.FControl)]
    [ComSourceInterfaces("FensaTec.Wrapper.IActiveFormXEvents\0\0")]
    [Guid("9F4196ED-27AC-48DA-9B8C-CAD0BAAF6CD4")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport]
    public class ActiveFormXClass : IActiveFormX, ActiveFormX, IActiveFormXEvents_Event
    {
        /// <summary>
        /// DispId -512 is the standard OLE dispatch id for the stock Font property. get_Font,
        /// let_Font and set_Font are its get, assign-by-value and assign-by-reference accessors.
        /// SpecialName marks them as accessors rather than ordinary methods.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(-512)]
        [SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        [return: ComAliasName("stdole.IFontDisp")]
        public virtual extern stdole.IFontDisp get_Font();
        [DispId(-512)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [SpecialName]
        public virtual extern void let_Font([In] [MarshalAs(UnmanagedType.Interface)] [ComAliasName("stdole.IFontDisp")] stdole.IFontDisp Value);
        /// <summary>
        /// Unlike let_Font, this passes the font by reference, matching a put-by-reference on the
        /// same DispId.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(-512)]
        [SpecialName]
        public virtual extern void set_Font([In] [MarshalAs(UnmanagedType.Interface)] [ComAliasName("stdole.IFontDisp")] ref stdole.IFontDisp Value);
    }

    [ClassInterface(ClassInterfaceType.None)]
    [Guid("16BF3C01-F46D-4F25-9876-A4A33B5EAA41")]
    [ComImport]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    public class CrmFileBlockClass : ICRMFileBlock, CrmFileBlock
    {
        /// <summary>
        /// The BStr return is turned into a managed string.
        /// </summary>
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string NextRow();

        /// <summary>
        /// UnmanagedType.Struct on an object return means a VARIANT, which is unpacked into
        /// whatever managed type it holds. Range checking on AIndex, if any, happens inside the COM
        /// object.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Struct)]
        [DispId(4)]
        public virtual extern object GetField([In] int AIndex);
    }

    /// <summary>
    /// This is a dual interface, so declaration order sets the vtable slots. Reordering, adding or
    /// removing members here would make early-bound calls land on the wrong slot.
    /// </summary>
    [ComImport]
    [TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
    [Guid("77EB6C89-BD2A-4347-A902-C2D153B9B5A2")]
    public interface IActiveFormX
    {
        /// <summary>
        /// The accessors keep one DispId and are told apart by invocation kind (get, put, putref),
        /// not by separate ids.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(-512)]
        [SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        [return: ComAliasName("stdole.IFontDisp")]
        stdole.IFontDisp get_Font();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [SpecialName]
        [DispId(-512)]
        void let_Font([In] [MarshalAs(UnmanagedType.Interface)] [ComAliasName("stdole.IFontDisp")] stdole.IFontDisp Value);
        [DispId(-512)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void set_Font([In] [MarshalAs(UnmanagedType.Interface)] [ComAliasName("stdole.IFontDisp")] ref stdole.IFontDisp Value);
    }

    /// <summary>
    /// A dispatch-only interface, so the COM source calls these methods by DispId alone. The ids
    /// must match the ones the source fires, and member order does not matter. PreserveSig means no
    /// HRESULT translation is applied to these calls.
    /// </summary>
    [ComImport]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [Guid("1D9A18F7-66FF-4D31-A906-7BAF331387F3")]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface IActiveFormXEvents
    {
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig, MethodCodeType=MethodCodeType.Runtime)]
        void OnActivate();
        [DispId(2)]
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig, MethodCodeType=MethodCodeType.Runtime)]
        void OnClick();
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(3)]
        void OnCreate();
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(5)]
        void OnDblClick();
        [DispId(6)]
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig, MethodCodeType=MethodCodeType.Runtime)]
        void OnDestroy();
        [DispId(7)]
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig, MethodCodeType=MethodCodeType.Runtime)]
        void OnDeactivate();
        /// <summary>
        /// [In][Out] ref means a handler may change Key, and the changed value goes back to the COM
        /// caller.
        /// </summary>
        [DispId(11)]
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig, MethodCodeType=MethodCodeType.Runtime)]
        void OnKeyPress([In] [Out] ref short Key);
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(16)]
        void OnPaint();
    }

    /// <summary>
    /// ComVisible(false) keeps these delegate types out of any exported type library.
    /// </summary>
    [ComVisible(false)]
    public delegate void IActiveFormXEvents_OnActivateEventHandler();
    [ComVisible(false)]
    public delegate void IActiveFormXEvents_OnClickEventHandler();

    [ComVisible(false)]
    public delegate void IActiveFormXEvents_OnCreateEventHandler();
    [ComVisible(false)]
    public delegate void IActiveFormXEvents_OnDblClickEventHandler();

    [ComVisible(false)]
    public delegate void IActiveFormXEvents_OnDeactivateEventHandler();
    [ComVisible(false)]
    public delegate void IActiveFormXEvents_OnDestroyEventHandler();

    /// <summary>
    /// The ref parameter lets a handler rewrite the key code that OnKeyPress returns.
    /// </summary>
    [ComVisible(false)]
    public delegate void IActiveFormXEvents_OnKeyPressEventHandler([In] [Out] ref short Key);
    [ComVisible(false)]
    public delegate void IActiveFormXEvents_OnPaintEventHandler();
    /// <summary>
    /// Each event method calls its delegate field if one is set. When the field is null the call is
    /// silently ignored.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FHidden)]
    public sealed class IActiveFormXEvents_SinkHelper : IActiveFormXEvents
    {
        /// <summary>
        /// Public fields hold the single delegate per event. A null field means the event has no
        /// handler.
        /// </summary>
        public IActiveFormXEvents_OnActivateEventHandler m_OnActivateDelegate;
        public IActiveFormXEvents_OnClickEventHandler m_OnClickDelegate;
        public IActiveFormXEvents_OnCreateEventHandler m_OnCreateDelegate;
        public IActiveFormXEvents_OnDblClickEventHandler m_OnDblClickDelegate;
        public IActiveFormXEvents_OnDestroyEventHandler m_OnDestroyDelegate;
        public IActiveFormXEvents_OnDeactivateEventHandler m_OnDeactivateDelegate;
        public IActiveFormXEvents_OnKeyPressEventHandler m_OnKeyPressDelegate;
        public IActiveFormXEvents_OnPaintEventHandler m_OnPaintDelegate;
        /// <summary>
        /// An int the constructor sets to 0. Nothing in this file reads it or changes it
        /// afterwards.
        /// </summary>
        public int m_dwCookie;
        public void OnActivate()
        {
            if (this.m_OnActivateDelegate != null)
            {
                this.m_OnActivateDelegate();
                return;
            }
        }

        public void OnClick()
        {
            if (this.m_OnClickDelegate != null)
            {
                this.m_OnClickDelegate();
                return;
            }
        }

        public void OnCreate()
        {
            if (this.m_OnCreateDelegate != null)
            {
                this.m_OnCreateDelegate();
                return;
            }
        }

        public void OnDblClick()
        {
            if (this.m_OnDblClickDelegate != null)
            {
                this.m_OnDblClickDelegate();
                return;
            }
        }

        public void OnDestroy()
        {
            if (this.m_OnDestroyDelegate != null)
            {
                this.m_OnDestroyDelegate();
                return;
            }
        }

        public void OnDeactivate()
        {
            if (this.m_OnDeactivateDelegate != null)
            {
                this.m_OnDeactivateDelegate();
                return;
            }
        }

        /// <summary>
        /// Key is passed through by ref. With no handler, Key goes back unchanged.
        /// </summary>
        public void OnKeyPress(ref short Key)
        {
            if (this.m_OnKeyPressDelegate != null)
            {
                this.m_OnKeyPressDelegate(ref Key);
                return;
            }
        }

        public void OnPaint()
        {
            if (this.m_OnPaintDelegate != null)
            {
                this.m_OnPaintDelegate();
                return;
            }
        }

        /// <summary>
        /// The internal constructor means only code in this assembly can create a sink. The
        /// constructor starts with no delegates and a zero m_dwCookie.
        /// </summary>
        internal IActiveFormXEvents_SinkHelper()
        {
            this.m_dwCookie = 0;
            this.m_OnActivateDelegate = null;
            this.m_OnClickDelegate = null;
            this.m_OnCreateDelegate = null;
            this.m_OnDblClickDelegate = null;
            this.m_OnDestroyDelegate = null;
            this.m_OnDeactivateDelegate = null;
            this.m_OnKeyPressDelegate = null;
            this.m_OnPaintDelegate = null;
        }
    }

    /// <summary>
    /// ICRMFileBlock is dual like IActiveFormX, so its vtable layout depends on member order.
    /// DispIds 1 and 4 must match those used by CrmFileBlockClass.
    /// </summary>
    [ComImport]
    [Guid("57C19E20-2143-47C4-AB08-22022338D736")]
    [TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
    public interface ICRMFileBlock
    {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string NextRow();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object GetField([In] int AIndex);
    }

    /// <summary>
    /// Values are explicit, so the declaration order does not affect them. For example,
    /// BlockModeView is 0 and BlockModeClear is 6. BlockUndef is -1, which lies outside the
    /// non-negative values of the other members.
    /// </summary>
    [Guid("3FDAD0A6-9A15-49A3-8FDC-FE9AB124EA55")]
    public enum BlockMode
    {
        BlockModeEdit = 1,
        BlockModeView = 0,
        BlockModeSave = 2,
        BlockModePreDelete = 3,
        BlockModePostDelete = 4,
        BlockModeClear = 6,
        BlockUndef = -1
    }
}
