namespace Bellatec.ServiceReport.Utility
{
    /// <summary>
    /// Options to indicate what for report blocks to display
    /// </summary>
    public class ViewOptions
    {
        /// <summary>
        /// The fields are internal, so code in the same assembly can set them directly without
        /// going through the properties. Each property below only reads or writes its own field and
        /// has no side effects.
        /// </summary>
        internal bool m_blnShowReportHeader;
        internal bool m_blnShowTruck;
        internal bool m_blnShowWorkOrderClosing;
        internal bool m_blnShowRepairBackground;
        internal bool m_blnShowSegmentInfo;
        internal bool m_blnShowAdditionalOpportunities;
        internal bool m_blnShowPartsCausingFailure;
        internal bool m_blnShowParts;
        internal bool m_blnShowLabor;
        internal bool m_blnShowLaborInOut;
        internal bool m_blnShowApplicationData;
        internal bool m_blnShowMiscCosts;
        internal bool m_blnShowMileage;
        internal bool m_blnShowAttachments;

        /// <summary>
        /// Display ReportHeader flag
        /// </summary>
        public bool ShowReportHeader
        {
            get { return this.m_blnShowReportHeader; }
            set { this.m_blnShowReportHeader = value; }
        }

        /// <summary>
        /// Display Trucks flag
        /// </summary>
        public bool ShowTruck
        {
            get { return this.m_blnShowTruck; }
            set { this.m_blnShowTruck = value; }
        }

        /// <summary>
        /// Display WorkOrderClosing flag
        /// </summary>
        public bool ShowWorkOrderClosing
        {
            get { return this.m_blnShowWorkOrderClosing; }
            set { this.m_blnShowWorkOrderClosing = value; }
        }

        /// <summary>
        /// Display RepairBackground flag
        /// </summary>
        public bool ShowRepairBackground
        {
            get { return this.m_blnShowRepairBackground; }
            set { this.m_blnShowRepairBackground = value; }
        }

        /// <summary>
        /// Display SegmentInfo flag
        /// </summary>
        public bool ShowSegmentInfo
        {
            get { return this.m_blnShowSegmentInfo; }
            set { this.m_blnShowSegmentInfo = value; }
        }

        /// <summary>
        /// Display Additional Opportunities flag
        /// </summary>
        public bool ShowAdditionalOpportunities
        {
            get { return this.m_blnShowAdditionalOpportunities; }
            set { this.m_blnShowAdditionalOpportunities = value; }
        }

        /// <summary>
        /// Display Parts Causing Failure flag
        /// </summary>
        public bool ShowPartsCausingFailure
        {
            get { return this.m_blnShowPartsCausingFailure; }
            set { this.m_blnShowPartsCausingFailure = value; }
        }

        /// <summary>
        /// Display Parts flag
        /// </summary>
        public bool ShowParts
        {
            get { return this.m_blnShowParts; }
            set { this.m_blnShowParts = value; }
        }

        /// <summary>
        /// Display Labors flag
        /// </summary>
        public bool ShowLabor
        {
            get { return this.m_blnShowLabor; }
            set { this.m_blnShowLabor = value; }
        }

        /// <summary>
        /// Display Labor In Out flag
        /// </summary>
        public bool ShowLaborInOut
        {
            get { return this.m_blnShowLaborInOut; }
            set { this.m_blnShowLaborInOut = value; }
        }

        /// <summary>
        /// Display Application Data flag
        /// </summary>
        public bool ShowApplicationData
        {
            get { return this.m_blnShowApplicationData; }
            set { this.m_blnShowApplicationData = value; }
        }

        /// <summary>
        /// Display Misscellaneous Cost flag
        /// </summary>
        public bool ShowMiscCosts
        {
            get { return this.m_blnShowMiscCosts; }
            set { this.m_blnShowMiscCosts = value; }
        }

        /// <summary>
        /// Display milage flag
        /// </summary>
        public bool ShowMileage
        {
            get { return this.m_blnShowMileage; }
            set { this.m_blnShowMileage = value; }
        }

        /// <summary>
        /// Display Attachments flag
        /// </summary>
        public bool ShowAttachments
        {
            get { return this.m_blnShowAttachments; }
            set { this.m_blnShowAttachments = value; }
        }
    }
}
