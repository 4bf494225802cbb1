/*
 * Exposes a COM chart control to .NET through runtime-callable wrappers. Creating the
 * EChartControl interface with new produces an EChartControlClass, whose extern methods the
 * runtime forwards to the native control by dispatch ID. The event side pairs an outgoing
 * dispinterface with a provider that keeps a connection point and a list of sink helpers. Each
 * helper records the cookie from its advise, and the provider's Finalize uses those cookies to
 * disconnect. The event interfaces declare no members, so the wiring carries no callbacks.
 */
namespace EChartControlLib {
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// The control's outgoing event dispinterface. It declares no members.
    /// </summary>
    [ComImportAttribute()]
    [GuidAttribute("0334887D-9289-4355-841D-01A6E6826255")]
    [InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIDispatch)]
    [TypeLibTypeAttribute(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDispatchable)]
    public interface _DEChartControlEvents {
    }
    
    /// <summary>
    /// Events interface that ties _DEChartControlEvents to its provider.
    /// </summary>
    [ComEventInterfaceAttribute(typeof(_DEChartControlEvents), typeof(_DEChartControlEvents_EventProvider))]
    [TypeLibTypeAttribute(TypeLibTypeFlags.FHidden)]
    public interface _DEChartControlEvents_Event {
    }
    
    /// <summary>
    /// Coclass interface: _DEChartControl plus its events, created as EChartControlClass.
    /// </summary>
    [ComImportAttribute()]
    [GuidAttribute("0523AC23-55B4-46C2-9DB1-489DECF85CF3")]
    [CoClassAttribute(typeof(EChartControlClass))]
    public interface EChartControl : _DEChartControl, _DEChartControlEvents_Event {
    }
    
    internal sealed partial class _DEChartControlEvents_EventProvider {
        
        // Unadvise every sink helper and release the connection point; nothing to undo before Init.
        void Finalize() {
            // A null connection point means no helper was ever advised, so the list and the COM
            // reference have nothing to undo and the method returns early.
            if ((m_ConnectionPoint == null)) {
                return;
            }
            // Each helper is unadvised by the cookie it stored, so the connection point must still
            // be alive here; releasing it before this loop would leave nothing to unadvise on.
            foreach (_DEChartControlEvents_SinkHelper sinkHelper in m_aEventSinkHelpers) {
                m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
            }
            // Clearing only after every Unadvise keeps the list and the connection point
            // consistent. With helpers holding cookies 1 and 2, two Unadvise calls run and then
            // the list is empty.
            m_aEventSinkHelpers.Clear();
            // ReleaseComObject drops the wrapper's reference to the native connection point rather
            // than waiting for garbage collection.
            Marshal.ReleaseComObject(m_ConnectionPoint);
            // Nulling the field makes a repeat call stop at the guard above instead of unadvising
            // again or releasing a released object.
            m_ConnectionPoint = null;
        }
    }
    
    /// <summary>
    /// ClassInterfaceType.None exposes only the implemented event interface to COM, with no
    /// generated class interface. Because that interface has no members, an advised helper has no
    /// event methods to receive calls.
    /// </summary>
    [ClassInterfaceAttribute(ClassInterfaceType.None)]
    [TypeLibTypeAttribute(TypeLibTypeFlags.FHidden)]
    public sealed class _DEChartControlEvents_SinkHelper : _DEChartControlEvents {
        
        /// <summary>
        /// Holds the cookie the connection point hands back on advise; Finalize passes it to
        /// Unadvise, so it must stay unchanged while the helper is connected.
        /// </summary>
        public int m_dwCookie;
        
        /// <summary>
        /// Zero marks a helper that has not yet been advised. Construction is internal, so only
        /// code in this assembly creates helpers.
        /// </summary>
        internal _DEChartControlEvents_SinkHelper() {
            this.m_dwCookie = 0;
        }
    }
    
    /// <summary>
    /// ComImport makes the runtime create the native class by this GUID, and FCanCreate marks it
    /// creatable. The source-interface string is a null-separated list ended by a double null,
    /// naming the event interface as the class's outgoing interface.
    /// </summary>
    [ComImportAttribute()]
    [GuidAttribute("0633DBFF-8E6C-4B2F-B4E2-08561727D1A8")]
    [ClassInterfaceAttribute(ClassInterfaceType.None)]
    [ComSourceInterfacesAttribute("EChartControlLib._DEChartControlEvents\0\0")]
    [TypeLibTypeAttribute(TypeLibTypeFlags.FCanCreate)]
    public class EChartControlClass : _DEChartControl, EChartControl, _DEChartControlEvents_Event {
        
        /// <summary>
        /// Dispatch ID -552 is the standard OLE ID for a control's about box. Every later method
        /// uses a small positive ID that must match the native control's dispatch table, so
        /// reordering or renumbering here would call the wrong native member.
        /// </summary>
        [DispIdAttribute(-552)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void AboutBox();
        
        /// <summary>
        /// PreserveSig keeps the declared signature, so the bool comes back as a value and callers
        /// check it rather than waiting for an exception. The path string is marshaled as a BSTR,
        /// as are the other string parameters and results in this class.
        /// </summary>
        [DispIdAttribute(1)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern bool SetResourcePath([MarshalAs(UnmanagedType.BStr)] string strResourcePath);
        
        /// <summary>
        /// The string is passed through as a BSTR untouched, so any path or name rules are applied
        /// by the native control.
        /// </summary>
        [DispIdAttribute(2)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern bool LoadPaperChart([MarshalAs(UnmanagedType.BStr)] string strChart);
        
        [DispIdAttribute(3)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern bool UnloadPaperChart();
        
        [DispIdAttribute(4)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern bool SavePaperChart();
        
        /// <summary>
        /// Set and get methods come in pairs with consecutive IDs, such as 5 and 6 here; both sides
        /// of a pair must keep their IDs so a value written through one reads back through the
        /// other.
        /// </summary>
        [DispIdAttribute(5)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern bool SetChartDisplayMode(int iMode);
        
        [DispIdAttribute(6)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern int GetChartDisplayMode();
        
        [DispIdAttribute(7)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void RefreshChart();
        
        [DispIdAttribute(8)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern int GetNumberCharts();
        
        /// <summary>
        /// The index goes straight to the native control, so no range check happens on the managed
        /// side and bounds handling belongs to the control.
        /// </summary>
        [DispIdAttribute(9)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetChartName(int index);
        
        [DispIdAttribute(10)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void SetChartOperationMode(int iOprMode);
        
        [DispIdAttribute(11)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern int GetChartOperationMode();
        
        [DispIdAttribute(12)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern bool EraseChart(int iEraseMode);
        
        [DispIdAttribute(13)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern bool SavePaperChartImage();
        
        [DispIdAttribute(14)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern bool SetParallelRulerDisplayStatus(int iDispStatus);
        
        [DispIdAttribute(15)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern int GetParallelRulerDisplayStatus();
        
        [DispIdAttribute(16)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern bool SetParallelRulerAngle(float fAngleDeg);
        
        [DispIdAttribute(17)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern float GetParallelRulerAngle();
        
        /// <summary>
        /// The divider methods take an iType selector first, and each one forwards it unchanged so
        /// the control can tell the dividers apart. A value set for one type is read back by
        /// passing the same type to the matching getter.
        /// </summary>
        [DispIdAttribute(18)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern bool SetDividerDisplayStatus(int iType, int iDispStatus);
        
        [DispIdAttribute(19)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern int GetDividerDisplayStatus(int iType);
        
        /// <summary>
        /// Takes two angles in degrees, fAngleDeg and fDeltaDeg, passed as floats; any range limits
        /// are enforced by the control.
        /// </summary>
        [DispIdAttribute(20)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern bool SetDividerRotationAngle(int iType, float fAngleDeg, float fDeltaDeg);
        
        [DispIdAttribute(21)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern float GetDividerRotationAngle(int iType);
        
        [DispIdAttribute(22)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern bool SetDividerInternalAngle(int iType, float fAngleDeg);
        
        [DispIdAttribute(23)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern float GetDividerInternalAngle(int iType);
        
        /// <summary>
        /// Symbol images are looked up by a category plus an index. These getters forward both
        /// values unchecked, so any count or bounds rule belongs to the control.
        /// </summary>
        [DispIdAttribute(24)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern int GetNumberSymbolImages(int iSymbCat);
        
        [DispIdAttribute(25)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern int GetSymbolImageID(int iSymbCat, int index);
        
        [DispIdAttribute(26)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetSymbolImagePath(int iSymbCat, int index);
        
        [DispIdAttribute(27)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetSymbolImageText(int iSymbCat, int index);
        
        [DispIdAttribute(28)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void SetActiveSymbolID(int id);
        
        [DispIdAttribute(29)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern int GetActiveSymbolID();
        
        /// <summary>
        /// The zoom and scale values cross as single-precision floats, so a value read back from
        /// the getter may differ slightly from the one set.
        /// </summary>
        [DispIdAttribute(30)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void SetZoomPercentage(float fPerc);
        
        [DispIdAttribute(31)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern float GetZoomPercentage();
        
        [DispIdAttribute(32)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void SetParallelRulerScaleFactor(float fScaleFact);
        
        [DispIdAttribute(33)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern float GetParallelRulerScaleFactor();
        
        [DispIdAttribute(34)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void SetDividerScaleFactor(int iType, float fScaleFact);
        
        [DispIdAttribute(35)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern float GetDividerScaleFactor(int iType);
        
        [DispIdAttribute(36)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void AddCircle();
        
        [DispIdAttribute(37)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void SetActiveSymbolString([MarshalAs(UnmanagedType.BStr)] string strVal);
        
        [DispIdAttribute(38)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void ResetParallelRuler();
        
        [DispIdAttribute(39)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void ResetDivider(int iType);
        
        [DispIdAttribute(40)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void SetDividerOpenCloseFixedLeg(int iType, int iPart);
        
        [DispIdAttribute(41)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern int GetDividerOpenCloseFixedLeg(int iType);
        
        /// <summary>
        /// Sends two BSTR strings and an int category in one call, in the declared order, which
        /// must match the native parameter order.
        /// </summary>
        [DispIdAttribute(42)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void UpdateAnswer([MarshalAs(UnmanagedType.BStr)] string strChart, int iChartCat, [MarshalAs(UnmanagedType.BStr)] string strAns);
        
        [DispIdAttribute(43)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void SaveResult();
        
        /// <summary>
        /// The three colour components go as separate ints with no managed clamping, so the control
        /// decides how out-of-range values are handled.
        /// </summary>
        [DispIdAttribute(44)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void SetLineColor(int iR, int iG, int iB);
        
        /// <summary>
        /// The callback is passed as a plain int value, and the marshaler copies it to the control
        /// without interpreting it; the same holds for the middle and right button setters.
        /// </summary>
        [DispIdAttribute(45)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void SetLeftButtonCallback(int ptrCallback);
        
        [DispIdAttribute(46)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void SetMidButtonCallback(int ptrCallback);
        
        [DispIdAttribute(47)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void SetRightButtonCallback(int ptrCallback);
        
        [DispIdAttribute(48)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void SetActiveSymbolAngle(float fAngleDeg);
        
        [DispIdAttribute(49)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void SetZoomLock(int iLock);
        
        [DispIdAttribute(50)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void AddCompassMark();
        
        [DispIdAttribute(51)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void SetCompassArcOperation(int iMode);
        
        [DispIdAttribute(52)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void SetActiveSymbolFontInfo(int iSize, int iStyle);
        
        /// <summary>
        /// Unlike SavePaperChartImage, these save and load variants take an explicit path string,
        /// and each returns a bool result for the caller to check.
        /// </summary>
        [DispIdAttribute(53)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern bool SavePaperChartImageName([MarshalAs(UnmanagedType.BStr)] string strPath);
        
        [DispIdAttribute(54)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern bool SavePaperChartARIFormat([MarshalAs(UnmanagedType.BStr)] string strPath);
        
        [DispIdAttribute(55)]
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern bool LoadPaperChartARIFormat([MarshalAs(UnmanagedType.BStr)] string strPath);
    }
}
