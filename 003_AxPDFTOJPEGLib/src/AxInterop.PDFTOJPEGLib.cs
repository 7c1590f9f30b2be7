/*
 * Hosts a COM control, picked by its class id, inside a Windows Forms AxHost and forwards typed
 * calls to it. AttachInterfaces casts the hosted object to its dispatch interface and stores it in
 * ocx. Every public X method checks ocx, then passes its arguments through unchanged and returns
 * the control's integer result. CreateSink and DetachSink connect and disconnect an event sink
 * object through a connection point cookie. AxHost calls these overrides itself, so ocx can only
 * be used once the control has been created and its interfaces attached.
 */
namespace AxPDFTOJPEGLib {
    using Microsoft.Win32;
    using System;
    using System.ComponentModel;
    using System.Runtime.InteropServices;
    
    
    [System.Windows.Forms.AxHost.ClsidAttribute("{05b3cc94-a362-4f11-b113-d24fef0ac742}")]
    [System.ComponentModel.DesignTimeVisibleAttribute(true)]
    public class AxPdftojpeg : System.Windows.Forms.AxHost {
        
        /// <summary>
        /// Set only by AttachInterfaces. If the cast there fails it stays null, and each wrapper
        /// method then throws InvalidActiveXStateException instead of calling the control.
        /// </summary>
        private PDFTOJPEGLib._DPdftojpeg ocx;
        
        private AxPdftojpegEventMulticaster eventMulticaster;
        
        /// <summary>
        /// Handle for the event connection made in CreateSink. DetachSink disconnects through it.
        /// </summary>
        private System.Windows.Forms.AxHost.ConnectionPointCookie cookie;
        
        /// <summary>
        /// The GUID passed to AxHost must match the ClsidAttribute on the class, since AxHost uses
        /// it to create the control instance.
        /// </summary>
        public AxPdftojpeg() : 
                base("05b3cc94-a362-4f11-b113-d24fef0ac742") {
        }
        
        /// <summary>
        /// Like the other wrappers below, this throws when AxHost has not yet attached the
        /// control's interface. Otherwise it returns the control's integer without reading any
        /// meaning into it.
        /// </summary>
        public virtual int XLoad(string filename, string password) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("XLoad", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            int retVal = this.ocx.XLoad(filename, password);
            return retVal;
        }
        
        public virtual int XFree(int id) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("XFree", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            int retVal = this.ocx.XFree(id);
            return retVal;
        }
        
        public virtual int XEncode(int id, int pageno) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("XEncode", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            int retVal = this.ocx.XEncode(id, pageno);
            return retVal;
        }
        
        public virtual int XEncodeEx(int id, int pageno, string fname) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("XEncodeEx", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            int retVal = this.ocx.XEncodeEx(id, pageno, fname);
            return retVal;
        }
        
        /// <summary>
        /// All thirteen arguments are forwarded by position, so their order must match the
        /// control's interface. Swapping two int arguments would still compile and would send the
        /// wrong values.
        /// </summary>
        public virtual int XSetParam(int id, string outpath, int imagetype, int bitcount, int mode, int quality, int grayscale, int other, int rotate, int width, int height, int xdpi, int ydpi) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("XSetParam", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            int retVal = this.ocx.XSetParam(id, outpath, imagetype, bitcount, mode, quality, grayscale, other, rotate, width, height, xdpi, ydpi);
            return retVal;
        }
        
        public virtual int XGetCount(int id) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("XGetCount", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            int retVal = this.ocx.XGetCount(id);
            return retVal;
        }
        
        public virtual int XGetWidth(int id, int pageno) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("XGetWidth", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            int retVal = this.ocx.XGetWidth(id, pageno);
            return retVal;
        }
        
        public virtual int XGetHeight(int id, int pageno) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("XGetHeight", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            int retVal = this.ocx.XGetHeight(id, pageno);
            return retVal;
        }
        
        /// <summary>
        /// The font and style values go to the control as plain integers, and no range check is
        /// made on this side.
        /// </summary>
        public virtual int XSetWatermark(int id, string text, string fontname, int fontsize, int fontcolor, int isbold, int isitalic, int isunderline, int position, int xoff, int yoff) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("XSetWatermark", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            int retVal = this.ocx.XSetWatermark(id, text, fontname, fontsize, fontcolor, isbold, isitalic, isunderline, position, xoff, yoff);
            return retVal;
        }
        
        public virtual int XExtractText(string infile, string password, string outfile, int mode, int pagebreak) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("XExtractText", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            int retVal = this.ocx.XExtractText(infile, password, outfile, mode, pagebreak);
            return retVal;
        }
        
        /// <summary>
        /// Any failure while building the sink or advising the connection point is swallowed, so
        /// the control keeps working without events and cookie is left unassigned.
        /// </summary>
        protected override void CreateSink() {
            try {
                this.eventMulticaster = new AxPdftojpegEventMulticaster(this);
                this.cookie = new System.Windows.Forms.AxHost.ConnectionPointCookie(this.ocx, this.eventMulticaster, typeof(PDFTOJPEGLib._DPdftojpegEvents));
            }
            catch (System.Exception ) {
            }
        }
        
        /// <summary>
        /// If CreateSink failed, cookie was never assigned, and the exception Disconnect then
        /// raises is swallowed here.
        /// </summary>
        protected override void DetachSink() {
            try {
                this.cookie.Disconnect();
            }
            catch (System.Exception ) {
            }
        }
        
        /// <summary>
        /// GetOcx returns the hosted object. A failed cast is swallowed and leaves ocx null, which
        /// the wrapper methods then report as an invalid ActiveX state.
        /// </summary>
        protected override void AttachInterfaces() {
            try {
                this.ocx = ((PDFTOJPEGLib._DPdftojpeg)(this.GetOcx()));
            }
            catch (System.Exception ) {
            }
        }
    }
    
    /// <summary>
    /// With ClassInterfaceType.None, COM sees this object only through the event interface it
    /// implements, which is the interface the connection point in CreateSink is given.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class AxPdftojpegEventMulticaster : PDFTOJPEGLib._DPdftojpegEvents {
        
        /// <summary>
        /// Holds the hosting control and is set once, in the constructor.
        /// </summary>
        private AxPdftojpeg parent;
        
        public AxPdftojpegEventMulticaster(AxPdftojpeg parent) {
            this.parent = parent;
        }
    }
}
