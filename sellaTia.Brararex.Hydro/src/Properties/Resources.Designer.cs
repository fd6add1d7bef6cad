namespace sellaTia.Brararex.Hydro.Properties {
    /// <summary>
    ///   A strongly-typed resource class for the icons of the plug-in's tool buttons.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class Resources {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new global::System.Resources.ResourceManager("sellaTia.Brararex.Hydro.Properties.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }
        
        internal static System.Drawing.Icon info_edit_catchment {
            get {
                return ((System.Drawing.Icon)(ResourceManager.GetObject("info_edit_catchment")));
            }
        }
        
        internal static System.Drawing.Icon info_edit_node_inflow {
            get {
                return ((System.Drawing.Icon)(ResourceManager.GetObject("info_edit_node_inflow")));
            }
        }
        
        internal static System.Drawing.Icon info_edit_gauge {
            get {
                return ((System.Drawing.Icon)(ResourceManager.GetObject("info_edit_gauge")));
            }
        }
    }
}
