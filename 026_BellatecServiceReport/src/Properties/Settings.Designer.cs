namespace Bellatec.ServiceReport.Properties {
    
    
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "8.0.0.0")]
    internal sealed class Settings : global::System.Configuration.ApplicationSettingsBase {
        
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));
        
        public Settings() {
        }
        
        private void SettingChangingEventHandler(object sender, global::System.Configuration.SettingChangingEventArgs e) {
        }
        
        private void SettingsSavingEventHandler(object sender, global::System.ComponentModel.CancelEventArgs e) {
        }
        
        public static Settings Default {
            get {
                return defaultInstance;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        public bool SectionExpandedReportHeaderInfo {
            get {
                return ((bool)(this["SectionExpandedReportHeaderInfo"]));
            }
            set {
                this["SectionExpandedReportHeaderInfo"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        public bool SectionExpandedTruckInfo {
            get {
                return ((bool)(this["SectionExpandedTruckInfo"]));
            }
            set {
                this["SectionExpandedTruckInfo"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        public bool SectionExpandedSegmentInfo {
            get {
                return ((bool)(this["SectionExpandedSegmentInfo"]));
            }
            set {
                this["SectionExpandedSegmentInfo"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        public bool SectionExpandedPartCausingFailure {
            get {
                return ((bool)(this["SectionExpandedPartCausingFailure"]));
            }
            set {
                this["SectionExpandedPartCausingFailure"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        public bool SectionExpandedLabor {
            get {
                return ((bool)(this["SectionExpandedLabor"]));
            }
            set {
                this["SectionExpandedLabor"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        public bool SectionExpandedMiscellaneousCosts {
            get {
                return ((bool)(this["SectionExpandedMiscellaneousCosts"]));
            }
            set {
                this["SectionExpandedMiscellaneousCosts"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        public bool SectionExpandedMileage {
            get {
                return ((bool)(this["SectionExpandedMileage"]));
            }
            set {
                this["SectionExpandedMileage"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        public bool SectionExpandedRepairBackground {
            get {
                return ((bool)(this["SectionExpandedRepairBackground"]));
            }
            set {
                this["SectionExpandedRepairBackground"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        public bool SectionExpandedWorkorderClosing {
            get {
                return ((bool)(this["SectionExpandedWorkorderClosing"]));
            }
            set {
                this["SectionExpandedWorkorderClosing"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        public bool SectionExpandedAdditionalOpportunities {
            get {
                return ((bool)(this["SectionExpandedAdditionalOpportunities"]));
            }
            set {
                this["SectionExpandedAdditionalOpportunities"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        public bool SectionExpandedParts {
            get {
                return ((bool)(this["SectionExpandedParts"]));
            }
            set {
                this["SectionExpandedParts"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        public bool SectionExpandedApplicationData {
            get {
                return ((bool)(this["SectionExpandedApplicationData"]));
            }
            set {
                this["SectionExpandedApplicationData"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        public bool SectionExpandedFileAttachments {
            get {
                return ((bool)(this["SectionExpandedFileAttachments"]));
            }
            set {
                this["SectionExpandedFileAttachments"] = value;
            }
        }
    }
}
