/*
 * Hosts a COM ActiveX chart control inside Windows Forms by deriving from AxHost and exposing the
 * control's dispatch interface as ordinary .NET methods. AxHost creates the COM object from the
 * class ID. Once the object exists, AttachInterfaces casts it to _DEChartControl and stores it in
 * ocx. Every public method checks ocx first. If it is null the method throws
 * InvalidActiveXStateException carrying its own name; otherwise it passes its arguments through
 * unchanged and returns the control's result as-is. CreateSink and DetachSink register and remove
 * an event sink through a connection point cookie, and CreateSink reads ocx, so it relies on
 * AttachInterfaces having run successfully.
 */
namespace AxEChartControlLib
{
    /// <summary>
    /// The GUID in this attribute and the string passed to the base constructor are the same class
    /// ID; keep them identical when changing either, since they name the one COM class this host
    /// wraps.
    /// </summary>
    [System.Windows.Forms.AxHost.ClsidAttribute("{0633dbff-8e6c-4b2f-b4e2-08561727d1a8}")]
    [System.ComponentModel.DesignTimeVisible(true)]
    public class AxEChartControl : System.Windows.Forms.AxHost
    {
        /// <summary>
        /// Typed view of the hosted COM object. It is null until AttachInterfaces succeeds, and it
        /// stays null if the cast there fails; every wrapper method tests it before calling
        /// through.
        /// </summary>
        private EChartControlLib._DEChartControl ocx;
        /// <summary>
        /// Event sink handed to the connection point in CreateSink; it is created just before the
        /// cookie that registers it.
        /// </summary>
        private AxEChartControlEventMulticaster eventMulticaster;
        /// <summary>
        /// Registration of the sink with the control's event connection point. CreateSink sets it
        /// and DetachSink disconnects through it; it stays unset if CreateSink's try block fails.
        /// </summary>
        private System.Windows.Forms.AxHost.ConnectionPointCookie cookie;
        
        /// <summary>
        /// Passes the class ID without braces to AxHost, which creates the ActiveX instance later.
        /// This constructor does not set ocx, so the wrapper methods cannot be used until
        /// AttachInterfaces has stored the interface.
        /// </summary>
        public AxEChartControl() : 
            base("0633dbff-8e6c-4b2f-b4e2-08561727d1a8")
        {
            // Registers AboutBox as the delegate AxHost invokes when asked to show the control's
            // about dialog, so the request reaches the COM control through the same guarded path
            // as the other methods.
            this.SetAboutBoxDelegate(new System.Windows.Forms.AxHost.AboutBoxDelegate(this.AboutBox));
        }
        
        /// <summary>
        /// Like every wrapper below, throws InvalidActiveXStateException with
        /// ActiveXInvokeKind.MethodInvoke when no interface has been attached yet, instead of
        /// failing with a null reference.
        /// </summary>
        public virtual void AboutBox()
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("AboutBox", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.AboutBox();
        }
        
        /// <summary>
        /// The path string goes to the control unchanged, with no existence or format check on the
        /// .NET side; the returned bool is the control's own success flag.
        /// </summary>
        public virtual bool SetResourcePath(string strResourcePath)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetResourcePath", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.SetResourcePath(strResourcePath);
        }
        
        /// <summary>
        /// A false result from the control is returned to the caller as false and is not turned
        /// into an exception, so callers must check it themselves.
        /// </summary>
        public virtual bool LoadPaperChart(string strChart)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("LoadPaperChart", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.LoadPaperChart(strChart);
        }

        /// <summary>
        /// Takes no arguments and acts on whatever state the control currently holds; the bool
        /// result comes straight from the control.
        /// </summary>
        public virtual bool UnloadPaperChart()
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("UnloadPaperChart", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.UnloadPaperChart();
        }

        /// <summary>
        /// Saves with no path argument, unlike SavePaperChartImageName and SavePaperChartARIFormat,
        /// which take an explicit path.
        /// </summary>
        public virtual bool SavePaperChart()
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SavePaperChart", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.SavePaperChart();
        }
        
        /// <summary>
        /// The mode number is forwarded without range checking. GetChartDisplayMode reads back
        /// whatever value the control now reports, so an unaccepted value shows up as a false
        /// return or an unchanged mode.
        /// </summary>
        public virtual bool SetChartDisplayMode(int iMode)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetChartDisplayMode", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.SetChartDisplayMode(iMode);
        }
        
        /// <summary>
        /// Returns the control's current display mode; this is the read side of
        /// SetChartDisplayMode.
        /// </summary>
        public virtual int GetChartDisplayMode()
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetChartDisplayMode", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.GetChartDisplayMode();
        }
        
        public virtual void RefreshChart()
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("RefreshChart", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.RefreshChart();
        }
        
        /// <summary>
        /// Count to use with GetChartName. Indexes passed there are not checked against this count
        /// on the .NET side.
        /// </summary>
        public virtual int GetNumberCharts()
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetNumberCharts", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.GetNumberCharts();
        }

        /// <summary>
        /// The index is forwarded unchanged, for example GetChartName(0) asks the control for its
        /// first entry. Out-of-range handling is left entirely to the control.
        /// </summary>
        public virtual string GetChartName(int index)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetChartName", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }

            return this.ocx.GetChartName(index);
        }
        
        /// <summary>
        /// Returns nothing, unlike SetChartDisplayMode, so the caller cannot tell from this call
        /// whether the control accepted the mode; GetChartOperationMode can be used to read it
        /// back.
        /// </summary>
        public virtual void SetChartOperationMode(int iOprMode)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetChartOperationMode", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.SetChartOperationMode(iOprMode);
        }
        
        public virtual int GetChartOperationMode()
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetChartOperationMode", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.GetChartOperationMode();
        }
        
        /// <summary>
        /// The erase mode is passed through as a raw int; the bool result is the control's answer.
        /// </summary>
        public virtual bool EraseChart(int iEraseMode)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("EraseChart", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.EraseChart(iEraseMode);
        }
        
        /// <summary>
        /// Saves the image with no path argument; SavePaperChartImageName is the variant that takes
        /// a destination path.
        /// </summary>
        public virtual bool SavePaperChartImage()
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SavePaperChartImage", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.SavePaperChartImage();
        }
        
        /// <summary>
        /// The parallel-ruler set and get methods that follow come in pairs: each setter forwards a
        /// raw value, and the matching getter returns what the control reports.
        /// </summary>
        public virtual bool SetParallelRulerDisplayStatus(int iDispStatus)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetParallelRulerDisplayStatus", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.SetParallelRulerDisplayStatus(iDispStatus);
        }
        
        public virtual int GetParallelRulerDisplayStatus()
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetParallelRulerDisplayStatus", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.GetParallelRulerDisplayStatus();
        }
        
        /// <summary>
        /// The angle is a float in the unit its parameter name states and is passed through without
        /// normalising, so 370 is sent as 370 and not as 10.
        /// </summary>
        public virtual bool SetParallelRulerAngle(float fAngleDeg)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetParallelRulerAngle", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.SetParallelRulerAngle(fAngleDeg);
        }
        
        public virtual float GetParallelRulerAngle()
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetParallelRulerAngle", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.GetParallelRulerAngle();
        }
        
        /// <summary>
        /// The divider methods all take iType as their first argument to pick which divider they
        /// address. Getters must be called with the same iType that was used with the setter to
        /// read that divider's value back.
        /// </summary>
        public virtual bool SetDividerDisplayStatus(int iType, int iDispStatus)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetDividerDisplayStatus", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.SetDividerDisplayStatus(iType, iDispStatus);
        }
        
        public virtual int GetDividerDisplayStatus(int iType)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetDividerDisplayStatus", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.GetDividerDisplayStatus(iType);
        }
        
        /// <summary>
        /// Sends both an angle and a delta to the control in one call; GetDividerRotationAngle
        /// returns only a single float, the value the control reports.
        /// </summary>
        public virtual bool SetDividerRotationAngle(int iType, float fAngleDeg, float fDeltaDeg)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetDividerRotationAngle", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.SetDividerRotationAngle(iType, fAngleDeg, fDeltaDeg);
        }

        public virtual float GetDividerRotationAngle(int iType)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetDividerRotationAngle", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.GetDividerRotationAngle(iType);
        }
        
        public virtual bool SetDividerInternalAngle(int iType, float fAngleDeg)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetDividerInternalAngle", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.SetDividerInternalAngle(iType, fAngleDeg);
        }
        
        public virtual float GetDividerInternalAngle(int iType)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetDividerInternalAngle", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.GetDividerInternalAngle(iType);
        }
        
        /// <summary>
        /// The symbol-image methods are indexed by category and then by position. Use
        /// GetNumberSymbolImages with a category to learn how many positions exist before calling
        /// the per-index getters.
        /// </summary>
        public virtual int GetNumberSymbolImages(int iSymbCat)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetNumberSymbolImages", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.GetNumberSymbolImages(iSymbCat);
        }
        
        /// <summary>
        /// Returns the ID for one category and index pair. The ID is the kind of value
        /// SetActiveSymbolID accepts.
        /// </summary>
        public virtual int GetSymbolImageID(int iSymbCat, int index)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetSymbolImageID", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.GetSymbolImageID(iSymbCat, index);
        }

        /// <summary>
        /// Path string for the same category and index pair that GetSymbolImageID uses; the index
        /// is not bounds-checked here.
        /// </summary>
        public virtual string GetSymbolImagePath(int iSymbCat, int index)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetSymbolImagePath", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }

            return this.ocx.GetSymbolImagePath(iSymbCat, index);
        }

        /// <summary>
        /// Text for the same category and index pair; as with the other per-index getters, bounds
        /// are left to the control.
        /// </summary>
        public virtual string GetSymbolImageText(int iSymbCat, int index)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetSymbolImageText", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }

            return this.ocx.GetSymbolImageText(iSymbCat, index);
        }

        /// <summary>
        /// Returns nothing, so an ID the control does not know is not reported here;
        /// GetActiveSymbolID reads back the current value.
        /// </summary>
        public virtual void SetActiveSymbolID(int id)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetActiveSymbolID", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.SetActiveSymbolID(id);
        }
        
        public virtual int GetActiveSymbolID()
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetActiveSymbolID", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.GetActiveSymbolID();
        }
        
        /// <summary>
        /// The percentage is sent as a float exactly as given, with no clamping on the .NET side;
        /// GetZoomPercentage returns what the control then reports.
        /// </summary>
        public virtual void SetZoomPercentage(float fPerc)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetZoomPercentage", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.SetZoomPercentage(fPerc);
        }
        
        public virtual float GetZoomPercentage()
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetZoomPercentage", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.GetZoomPercentage();
        }
        
        /// <summary>
        /// Scale factor for the parallel ruler, forwarded unchanged; paired with
        /// GetParallelRulerScaleFactor.
        /// </summary>
        public virtual void SetParallelRulerScaleFactor(float fScaleFact)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetParallelRulerScaleFactor", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.SetParallelRulerScaleFactor(fScaleFact);
        }
        
        public virtual float GetParallelRulerScaleFactor()
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetParallelRulerScaleFactor", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.GetParallelRulerScaleFactor();
        }

        /// <summary>
        /// Per-divider scale factor, selected by iType like the other divider methods.
        /// </summary>
        public virtual void SetDividerScaleFactor(int iType, float fScaleFact)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetDividerScaleFactor", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.SetDividerScaleFactor(iType, fScaleFact);
        }
        
        public virtual float GetDividerScaleFactor(int iType)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetDividerScaleFactor", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.GetDividerScaleFactor(iType);
        }

        /// <summary>
        /// Takes no arguments, so whatever position or size the circle gets is decided inside the
        /// control.
        /// </summary>
        public virtual void AddCircle()
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("AddCircle", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.AddCircle();
        }

        public virtual void SetActiveSymbolString(string strVal)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetActiveSymbolString", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.SetActiveSymbolString(strVal);
        }

        /// <summary>
        /// Resets the parallel ruler; ResetDivider does the same for a single divider chosen by
        /// iType.
        /// </summary>
        public virtual void ResetParallelRuler()
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ResetParallelRuler", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.ResetParallelRuler();
        }

        public virtual void ResetDivider(int iType)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ResetDivider", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.ResetDivider(iType);
        }

        /// <summary>
        /// The iPart value is forwarded unchanged; GetDividerOpenCloseFixedLeg with the same iType
        /// returns the control's current setting.
        /// </summary>
        public virtual void SetDividerOpenCloseFixedLeg(int iType, int iPart)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetDividerOpenCloseFixedLeg", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.SetDividerOpenCloseFixedLeg(iType, iPart);
        }
        
        public virtual int GetDividerOpenCloseFixedLeg(int iType)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetDividerOpenCloseFixedLeg", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.GetDividerOpenCloseFixedLeg(iType);
        }

        /// <summary>
        /// Sends three values in one call: a chart string, a category number and an answer string,
        /// all unchanged. There is no return value.
        /// </summary>
        public virtual void UpdateAnswer(string strChart, int iChartCat, string strAns)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("UpdateAnswer", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.UpdateAnswer(strChart, iChartCat, strAns);
        }

        public virtual void SaveResult()
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SaveResult", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.SaveResult();
        }
        
        /// <summary>
        /// The colour is given as three separate ints rather than a System.Drawing.Color. Values
        /// are not clamped, so SetLineColor(255, 0, 128) sends exactly 255, 0 and 128, and
        /// out-of-range handling belongs to the control.
        /// </summary>
        public virtual void SetLineColor(int iR, int iG, int iB)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetLineColor", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.SetLineColor(iR, iG, iB);
        }
        
        /// <summary>
        /// The callback is passed as an int, the type the COM interface declares; the wrapper
        /// neither converts nor validates it. The middle- and right-button setters below follow the
        /// same pattern.
        /// </summary>
        public virtual void SetLeftButtonCallback(int ptrCallback)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetLeftButtonCallback", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.SetLeftButtonCallback(ptrCallback);
        }
        
        public virtual void SetMidButtonCallback(int ptrCallback)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetMidButtonCallback", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.SetMidButtonCallback(ptrCallback);
        }
        
        public virtual void SetRightButtonCallback(int ptrCallback)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetRightButtonCallback", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.SetRightButtonCallback(ptrCallback);
        }
        
        public virtual void SetActiveSymbolAngle(float fAngleDeg)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetActiveSymbolAngle", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.SetActiveSymbolAngle(fAngleDeg);
        }
        
        /// <summary>
        /// The lock flag is an int forwarded as-is; there is no matching getter in this class.
        /// </summary>
        public virtual void SetZoomLock(int iLock)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetZoomLock", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.SetZoomLock(iLock);
        }
        
        public virtual void AddCompassMark()
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("AddCompassMark", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.AddCompassMark();
        }

        /// <summary>
        /// The mode number goes straight to the control; there is no getter here to read it back.
        /// </summary>
        public virtual void SetCompassArcOperation(int iMode)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetCompassArcOperation", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.SetCompassArcOperation(iMode);
        }
        
        /// <summary>
        /// Size and style are forwarded as two raw ints with no mapping to System.Drawing font
        /// types.
        /// </summary>
        public virtual void SetActiveSymbolFontInfo(int iSize, int iStyle)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetActiveSymbolFontInfo", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.SetActiveSymbolFontInfo(iSize, iStyle);
        }

        /// <summary>
        /// Writes the image to the given path; the bool result reports the control's success.
        /// </summary>
        public virtual bool SavePaperChartImageName(string strPath)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SavePaperChartImageName", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.SavePaperChartImageName(strPath);
        }
        
        /// <summary>
        /// Save and load for that format are a matching pair, each taking a file path and returning
        /// the control's success flag.
        /// </summary>
        public virtual bool SavePaperChartARIFormat(string strPath)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SavePaperChartARIFormat", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.SavePaperChartARIFormat(strPath);
        }
        
        public virtual bool LoadPaperChartARIFormat(string strPath)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("LoadPaperChartARIFormat", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.LoadPaperChartARIFormat(strPath);
        }

        /// <summary>
        /// AxHost calls this to connect events. It uses ocx as the event source, so it depends on
        /// AttachInterfaces having stored the interface first. Any exception, including a null ocx,
        /// is swallowed; the control then runs without delivering events and nothing is reported.
        /// </summary>
        protected override void CreateSink()
        {
            try
            {
                // The sink must exist before the cookie is built, because the cookie constructor
                // registers this exact object with the control.
                this.eventMulticaster = new AxEChartControlEventMulticaster(this);
                // Create a connection point so the ActiveX control knows
                // where to fire its events.
                this.cookie = new System.Windows.Forms.AxHost.ConnectionPointCookie(this.ocx, this.eventMulticaster, typeof(EChartControlLib._DEChartControlEvents));
            }
            catch 
            {
            }
        }
        
        /// <summary>
        /// Disconnects the sink registered in CreateSink. The empty catch makes this a silent no-op
        /// when CreateSink never produced a cookie or the connection is already gone.
        /// </summary>
        protected override void DetachSink()
        {
            try
            {
                this.cookie.Disconnect();
            }
            catch 
            {
            }
        }

        /// <summary>
        /// AxHost calls this once the COM object exists. GetOcx returns the object, and the cast
        /// asks it for the _DEChartControl interface. If the cast fails the exception is swallowed
        /// and ocx stays null, so every wrapper method later throws InvalidActiveXStateException.
        /// </summary>
        protected override void AttachInterfaces()
        {
            try
            {
                this.ocx = ((EChartControlLib._DEChartControl)(this.GetOcx()));
            }
            catch 
            {
            }
        }
    }
    
    /// <summary>
    /// ClassInterfaceType.None stops a class interface being generated for this type, so COM sees
    /// the object only through _DEChartControlEvents when the connection point is set up.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class AxEChartControlEventMulticaster : EChartControlLib._DEChartControlEvents
    {
        /// <summary>
        /// Back-reference to the host control that owns this sink, set once by the constructor and
        /// not changed afterwards.
        /// </summary>
        private AxEChartControl parent;    
        public AxEChartControlEventMulticaster(AxEChartControl parent)
        {
            this.parent = parent;
        }
    }
}
