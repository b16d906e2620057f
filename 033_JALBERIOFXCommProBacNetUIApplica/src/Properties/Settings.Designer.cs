namespace JALBERIO.FXCommProBacNet.UI.Application.Properties {
    
    
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "8.0.0.0")]
    internal sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase {
        
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));
        
        public static Settings Default {
            get {
                return defaultInstance;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("JALBERIO.FXCommProBACnet.Driver.BacDoc.dll")]
        public string DRIVER_ASSEMBLY {
            get {
                return ((string)(this["DRIVER_ASSEMBLY"]));
            }
            set {
                this["DRIVER_ASSEMBLY"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool NEW_LOG_SESSION {
            get {
                return ((bool)(this["NEW_LOG_SESSION"]));
            }
            set {
                this["NEW_LOG_SESSION"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool ENABLE_LOG_FILE {
            get {
                return ((bool)(this["ENABLE_LOG_FILE"]));
            }
            set {
                this["ENABLE_LOG_FILE"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool ENABLE_APPLICATION_DATABASE_DOWNLOAD {
            get {
                return ((bool)(this["ENABLE_APPLICATION_DATABASE_DOWNLOAD"]));
            }
            set {
                this["ENABLE_APPLICATION_DATABASE_DOWNLOAD"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("JALBERIO.FXCommProBACnet.UI.P2PPlugin.dll")]
        public string P2P_PLUGIN_PATH {
            get {
                return ((string)(this["P2P_PLUGIN_PATH"]));
            }
            set {
                this["P2P_PLUGIN_PATH"] = value;
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool ENABLE_APPLICATION_COMPATIBILITY_CHECK {
            get {
                return ((bool)(this["ENABLE_APPLICATION_COMPATIBILITY_CHECK"]));
            }
        }
    }
}
