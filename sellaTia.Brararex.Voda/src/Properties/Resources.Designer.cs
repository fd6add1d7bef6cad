namespace sellaTia.Brararex.Voda.Properties {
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
                    resourceMan = new global::System.Resources.ResourceManager("sellaTia.Brararex.Voda.Properties.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }
        
        internal static System.Drawing.Icon info_edit_node {
            get {
                return ((System.Drawing.Icon)(ResourceManager.GetObject("info_edit_node")));
            }
        }
        
        internal static System.Drawing.Icon long_prof {
            get {
                return ((System.Drawing.Icon)(ResourceManager.GetObject("long_prof")));
            }
        }
    }
}
