/*
 * Declares the managed view of a chart control's COM automation interface, so .NET code can drive
 * the control through late-bound IDispatch calls. The members fall into groups: loading, saving
 * and erasing a paper chart; display and operation modes; a parallel ruler and dividers selected
 * by a type argument; symbol images and the active symbol; zoom; and mouse-button callbacks. The
 * interface holds no state and has no managed bodies. Every call is routed by its DispId to the
 * control, and any state that a Set call changes and a Get call reads lives in the control, not
 * here.
 */
namespace EChartControlLib
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The Guid must equal the interface ID that the control registers, or casting a control object
    /// to this interface fails. Because the interface is IDispatch-only, calls go through
    /// IDispatch::Invoke and are looked up by DispId. The order of members here therefore does not
    /// have to match any vtable.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDispatchable), Guid("0523AC23-55B4-46C2-9DB1-489DECF85CF3"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface _DEChartControl
    {
        /// <summary>
        /// DispId -552 is the standard OLE DISPID_ABOUTBOX used by ActiveX controls, so it must not
        /// be renumbered like the custom members. InternalCall means the runtime supplies the call
        /// stub, so no member here may be given a body.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(-552)]
        void AboutBox();
        /// <summary>
        /// The DispIds from 1 to 55 bind each method to the control's dispatch table. Renaming a
        /// method is harmless, but changing a number sends the call to a different control
        /// operation. A string argument is marshaled as a BSTR that the marshaler allocates for the
        /// call and frees afterwards. The control reports success or failure through the bool
        /// return.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1)]
        bool SetResourcePath([MarshalAs(UnmanagedType.BStr)] string strResourcePath);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(2)]
        bool LoadPaperChart([MarshalAs(UnmanagedType.BStr)] string strChart);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(3)]
        bool UnloadPaperChart();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(4)]
        bool SavePaperChart();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(5)]
        bool SetChartDisplayMode(int iMode);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(6)]
        int GetChartDisplayMode();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(7)]
        void RefreshChart();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(8)]
        int GetNumberCharts();
        /// <summary>
        /// The index is forwarded unchecked, so the valid range comes from the control, which
        /// reports the count through GetNumberCharts. The returned BSTR is copied into a managed
        /// string and released by the marshaler.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(9)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetChartName(int index);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(10)]
        void SetChartOperationMode(int iOprMode);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(11)]
        int GetChartOperationMode();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(12)]
        bool EraseChart(int iEraseMode);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(13)]
        bool SavePaperChartImage();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(14)]
        bool SetParallelRulerDisplayStatus(int iDispStatus);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(15)]
        int GetParallelRulerDisplayStatus();
        /// <summary>
        /// Angles cross as 4-byte floats in degrees, as the parameter name says. Nothing on this
        /// side normalizes or range-checks them.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(16)]
        bool SetParallelRulerAngle(float fAngleDeg);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(17)]
        float GetParallelRulerAngle();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(18)]
        bool SetDividerDisplayStatus(int iType, int iDispStatus);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(19)]
        int GetDividerDisplayStatus(int iType);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(20)]
        bool SetDividerRotationAngle(int iType, float fAngleDeg, float fDeltaDeg);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(21)]
        float GetDividerRotationAngle(int iType);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(22)]
        bool SetDividerInternalAngle(int iType, float fAngleDeg);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(23)]
        float GetDividerInternalAngle(int iType);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(24)]
        int GetNumberSymbolImages(int iSymbCat);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(25)]
        int GetSymbolImageID(int iSymbCat, int index);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(26)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetSymbolImagePath(int iSymbCat, int index);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(27)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetSymbolImageText(int iSymbCat, int index);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(28)]
        void SetActiveSymbolID(int id);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(29)]
        int GetActiveSymbolID();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(30)]
        void SetZoomPercentage(float fPerc);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(31)]
        float GetZoomPercentage();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(32)]
        void SetParallelRulerScaleFactor(float fScaleFact);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(33)]
        float GetParallelRulerScaleFactor();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(34)]
        void SetDividerScaleFactor(int iType, float fScaleFact);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(35)]
        float GetDividerScaleFactor(int iType);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(36)]
        void AddCircle();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(37)]
        void SetActiveSymbolString([MarshalAs(UnmanagedType.BStr)] string strVal);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(38)]
        void ResetParallelRuler();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(39)]
        void ResetDivider(int iType);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(40)]
        void SetDividerOpenCloseFixedLeg(int iType, int iPart);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(41)]
        int GetDividerOpenCloseFixedLeg(int iType);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(42)]
        void UpdateAnswer([MarshalAs(UnmanagedType.BStr)] string strChart, int iChartCat, [MarshalAs(UnmanagedType.BStr)] string strAns);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(43)]
        void SaveResult();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(44)]
        void SetLineColor(int iR, int iG, int iB);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(45)]
        void SetLeftButtonCallback(int ptrCallback);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(46)]
        void SetMidButtonCallback(int ptrCallback);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(47)]
        void SetRightButtonCallback(int ptrCallback);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(48)]
        void SetActiveSymbolAngle(float fAngleDeg);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(49)]
        void SetZoomLock(int iLock);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(50)]
        void AddCompassMark();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(51)]
        void SetCompassArcOperation(int iMode);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(52)]
        void SetActiveSymbolFontInfo(int iSize, int iStyle);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(53)]
        bool SavePaperChartImageName([MarshalAs(UnmanagedType.BStr)] string strPath);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(54)]
        bool SavePaperChartARIFormat([MarshalAs(UnmanagedType.BStr)] string strPath);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(55)]
        bool LoadPaperChartARIFormat([MarshalAs(UnmanagedType.BStr)] string strPath);
    }
}
