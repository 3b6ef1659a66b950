/*
 * Declares a module holding one shared constant, the log file name.
 */
namespace VTRSITLB80 {
    using Microsoft.VisualBasic.CompilerServices;
    
    [StandardModule]
    internal sealed class modMain {
        public const string LOGFILE = "VelmeVik.log";
    }
}
