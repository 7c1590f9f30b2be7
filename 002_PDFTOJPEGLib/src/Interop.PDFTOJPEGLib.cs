/*
 * Wraps a COM PDF-to-image component so .NET code can call it by IDispatch. The coclass
 * PdftojpegClass has no managed bodies; each extern method is forwarded by DispId. The Pdftojpeg
 * interface with its CoClass attribute lets `new Pdftojpeg()` create that component. Every method
 * except XLoad and XExtractText takes an int id as its first argument, and all of them return a
 * plain int. The event types connect to the component's connection point, but the source interface
 * declares no members.
 */
namespace PDFTOJPEGLib
{
    using System;
    using System.Collections;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;

    /// <summary>
    /// A dispatch source interface with no members, so no events reach .NET handlers through it.
    /// </summary>
    [ComImport, Guid("CBEF82F7-DDB3-46E7-82B1-348AF26F8188"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface _DPdftojpegEvents
    {
    }

    /// <summary>
    /// ComEventInterface links this managed event interface to the source interface and to the
    /// provider class that connects to it, and ComVisible(false) keeps it out of COM.
    /// </summary>
    [ComVisible(false), TypeLibType(TypeLibTypeFlags.FHidden), ComEventInterface(typeof(_DPdftojpegEvents), typeof(_DPdftojpegEvents_EventProvider))]
    public interface _DPdftojpegEvents_Event
    {
    }

    /// <summary>
    /// It shares its GUID with _DPdftojpeg. The CoClass attribute makes `new Pdftojpeg()` build a
    /// PdftojpegClass instance.
    /// </summary>
    [ComImport, Guid("066FB7DA-505E-4331-AE11-43311614AE88"), CoClass(typeof(PdftojpegClass))]
    public interface Pdftojpeg : _DPdftojpeg, _DPdftojpegEvents_Event
    {
    }

    [TypeLibType(TypeLibTypeFlags.FHidden), ClassInterface(ClassInterfaceType.None)]
    public sealed class _DPdftojpegEvents_SinkHelper : _DPdftojpegEvents
    {
        public int m_dwCookie;

        internal _DPdftojpegEvents_SinkHelper()
        {
            this.m_dwCookie = 0;
        }
    }

    /// <summary>
    /// Holds the component as an IConnectionPointContainer, the connection point found in it, and a
    /// list of sink helpers.
    /// </summary>
    internal sealed class _DPdftojpegEvents_EventProvider : _DPdftojpegEvents_Event, IDisposable
    {
        private ArrayList m_aEventSinkHelpers;
        private IConnectionPoint m_ConnectionPoint;
        private IConnectionPointContainer m_ConnectionPointContainer;

        /// <summary>
        /// The constructor must already have set the container, because FindConnectionPoint is
        /// called on it here.
        /// </summary>
        private void Init()
        {
            IConnectionPoint point;
            // These 16 bytes form the interface ID that FindConnectionPoint looks up.
            Guid tgtGUID = new Guid(new byte[] { 
                0xf7, 0x82, 0xef, 0xcb, 0xb3, 0xdd, 0xe7, 0x46, 0x82, 0xb1, 0x34, 0x8a, 0xf2, 0x6f, 0x81, 0x88
             });
            this.m_ConnectionPointContainer.FindConnectionPoint(ref tgtGUID, out point);
            this.m_ConnectionPoint = point;
            // The sink list is created only after the connection point lookup has returned.
            this.m_aEventSinkHelpers = new ArrayList();
        }

        /// <summary>
        /// The cast throws InvalidCastException if the object does not implement
        /// IConnectionPointContainer.
        /// </summary>
        public _DPdftojpegEvents_EventProvider(object container)
        {
            this.m_ConnectionPointContainer = (IConnectionPointContainer) container;
        }

        /// <summary>
        /// Its only step is to suppress finalization, and the held connection point, container and
        /// sink list are left untouched.
        /// </summary>
        public void Dispose()
        {
            GC.SuppressFinalize(this);
        }
    }

    /// <summary>
    /// The interface is dispatch-only (InterfaceIsIDispatch), so calls go through IDispatch by DispId,
    /// and each DispId must match the component's type library.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FCanCreate), Guid("066FB7DA-505E-4331-AE11-43311614AE88"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface _DPdftojpeg
    {
        /// <summary>
        /// The file name and password go to the component as BSTRs, and the int that comes back is
        /// the component's own result.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(1)]
        int XLoad([MarshalAs(UnmanagedType.BStr)] string filename, [MarshalAs(UnmanagedType.BStr)] string password);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(2)]
        int XFree(int id);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(3)]
        int XEncode(int id, int pageno);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(4)]
        int XEncodeEx(int id, int pageno, [MarshalAs(UnmanagedType.BStr)] string fname);
        /// <summary>
        /// The thirteen arguments go by position under DispId 5, so their order must match the type
        /// library exactly.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(5)]
        int XSetParam(int id, [MarshalAs(UnmanagedType.BStr)] string outpath, int imagetype, int bitcount, int mode, int quality, int grayscale, int other, int rotate, int width, int height, int xdpi, int ydpi);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(6)]
        int XGetCount(int id);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(7)]
        int XGetWidth(int id, int pageno);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(8)]
        int XGetHeight(int id, int pageno);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(9)]
        int XSetWatermark(int id, [MarshalAs(UnmanagedType.BStr)] string text, [MarshalAs(UnmanagedType.BStr)] string fontname, int fontsize, int fontcolor, int isbold, int isitalic, int isunderline, int position, int xoff, int yoff);
        /// <summary>
        /// Unlike the other methods it takes no id and works on the input and output file paths
        /// directly.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(10)]
        int XExtractText([MarshalAs(UnmanagedType.BStr)] string infile, [MarshalAs(UnmanagedType.BStr)] string password, [MarshalAs(UnmanagedType.BStr)] string outfile, int mode, int pagebreak);
    }

    /// <summary>
    /// This GUID is the class ID that creation uses, and it differs from the interface GUID.
    /// ComSourceInterfaces takes a null-separated list of names ending in a double null.
    /// </summary>
    [ComImport, ClassInterface(ClassInterfaceType.None), Guid("05B3CC94-A362-4F11-B113-D24FEF0AC742"), TypeLibType(TypeLibTypeFlags.FControl | TypeLibTypeFlags.FCanCreate), ComSourceInterfaces("PDFTOJPEGLib._DPdftojpegEvents\0\0")]
    public class PdftojpegClass : _DPdftojpeg, Pdftojpeg, _DPdftojpegEvents_Event
    {
        /// <summary>
        /// extern with InternalCall means the runtime sends each call to the COM object, and each
        /// DispId must match the one declared on _DPdftojpeg.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(1)]
        public virtual extern int XLoad([MarshalAs(UnmanagedType.BStr)] string filename, [MarshalAs(UnmanagedType.BStr)] string password);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(2)]
        public virtual extern int XFree(int id);
        [DispId(3), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern int XEncode(int id, int pageno);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(4)]
        public virtual extern int XEncodeEx(int id, int pageno, [MarshalAs(UnmanagedType.BStr)] string fname);
        /// <summary>
        /// The order of DispId and MethodImpl in the attribute list has no effect, and the call
        /// still goes to DispId 5.
        /// </summary>
        [DispId(5), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern int XSetParam(int id, [MarshalAs(UnmanagedType.BStr)] string outpath, int imagetype, int bitcount, int mode, int quality, int grayscale, int other, int rotate, int width, int height, int xdpi, int ydpi);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(6)]
        public virtual extern int XGetCount(int id);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(7)]
        public virtual extern int XGetWidth(int id, int pageno);
        [DispId(8), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern int XGetHeight(int id, int pageno);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(9)]
        public virtual extern int XSetWatermark(int id, [MarshalAs(UnmanagedType.BStr)] string text, [MarshalAs(UnmanagedType.BStr)] string fontname, int fontsize, int fontcolor, int isbold, int isitalic, int isunderline, int position, int xoff, int yoff);
        /// <summary>
        /// The parameter types and BStr marshalling repeat those in the interface, which keeps the
        /// class and interface bindings the same.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(10)]
        public virtual extern int XExtractText([MarshalAs(UnmanagedType.BStr)] string infile, [MarshalAs(UnmanagedType.BStr)] string password, [MarshalAs(UnmanagedType.BStr)] string outfile, int mode, int pagebreak);
    }
}
