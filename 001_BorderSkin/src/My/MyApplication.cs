#pragma warning disable 1591

namespace BorderSkin.My {
    
    
    /// <summary>
    /// Helper class for hosting the Windows Application framework objects in the console application.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("MyTemplate", "8.0.0.0")]
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
    internal class MyApplication : global::Microsoft.VisualBasic.ApplicationServices.ConsoleApplicationBase {
        
        /// <summary>
        /// Generated constructor that only forwards to the console application base, so the Visual
        /// Basic application services are available from this C# project.
        /// </summary>
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        public MyApplication() : 
                base() {
        }
    }
}
#pragma warning restore 1591
