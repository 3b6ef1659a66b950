/*
 * Exposes modOTError's error-tracking calls to COM clients through CPatternsLib. Each public
 * method runs its one call inside a try block. The exception filter first records the exception in
 * VB project data, then lets modOTError.FilterNativeException fill stackTrace and decide whether
 * to catch. A caught exception is logged with the native stack appended, and the project error is
 * then cleared. If the filter returns false, the exception propagates to the caller.
 */
using System;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;
using VTBase80;
namespace VTPatterns80
{
    [Guid("BD8BB2D3-806F-48D9-A043-117E9C4DE180"), ClassInterface(ClassInterfaceType.None)]
    [ComClass("BD8BB2D3-806F-48D9-A043-117E9C4DE180", "0A09C671-B6B3-4BE9-ADED-64E5AEDEFAB1")]
    public partial class CPatternsLib : CPatternsLib._CPatternsLib
    {
        /// <summary>
        /// Always returns true, so it can sit first in a when clause purely for its side effect:
        /// Err is set before FilterNativeException and LogError read Err().Number and Description.
        /// </summary>
        private static bool SetProjectError(Exception exception)
        {
            Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(exception);
            return true;
        }
        public void InitError(string sPath, string sLogFileName)
        {
            string stackTrace = string.Empty;
            try
            {
                modOTError.InitError(sPath, sLogFileName);
            }
            catch (Exception ex) when (SetProjectError(ex) && modOTError.FilterNativeException(IntPtr.Zero, ref stackTrace))
            {
                // The logged trace is the managed stack, a blank line, a header, then whatever
                // native stack text the filter wrote.
                modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + stackTrace, false);
                // Clearing resets Err, so a handled failure does not leak into the next Err-based
                // call.
                Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
            }
        }
        public bool ErrorOccurred()
        {
            string stackTrace = string.Empty;
            // Stays false if the call throws and the filter handles the exception.
            bool rValue = default;
            try
            {
                rValue = modOTError.ErrorOccurred();
            }
            catch (Exception ex) when (SetProjectError(ex) && modOTError.FilterNativeException(IntPtr.Zero, ref stackTrace))
            {
                modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + stackTrace, false);
                Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
            }

            return rValue;
        }
        public void ResetError()
        {
            string stackTrace = string.Empty;
            try
            {
                modOTError.ResetError();
            }
            catch (Exception ex) when (SetProjectError(ex) && modOTError.FilterNativeException(IntPtr.Zero, ref stackTrace))
            {
                modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + stackTrace, false);
                Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
            }
        }
        public void TestErrorHandling(bool bErrorHasBeenSolved)
        {
            string stackTrace = string.Empty;
            try
            {
                // IIf returns object, hence the conversion: true raises error number -1 and false
                // raises -2, which the filter below handles like any other failure.
                Information.Err().Raise(System.Convert.ToInt32(Interaction.IIf(bErrorHasBeenSolved, -1, -2)), "CPatternsLib.TestErrorHandling", "Testing error handling", null, null);
            }
            catch (Exception ex) when (SetProjectError(ex) && modOTError.FilterNativeException(IntPtr.Zero, ref stackTrace))
            {
                modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + stackTrace, false);
                Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
            }
        }
    }
}
