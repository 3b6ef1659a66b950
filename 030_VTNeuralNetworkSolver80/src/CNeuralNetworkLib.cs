/*
 * Each public method calls one modOTError routine inside a try block that shares the same two-part
 * exception filter. SetProjectErrorFilter runs first and records the exception as the Visual Basic
 * project error. modOTError.FilterNativeException then decides whether the catch runs and fills in
 * native stack text. When it does, the handler logs the error number, description and both stacks,
 * and clears the project error.
 */
using System;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using VTBase80;

namespace VTNeuralNetworkSolver80
{
	/// <summary>
	/// The library's error handling for the program: each member forwards to the matching
	/// VTBase80.modOTError routine inside the usual filtered catch, so a failure is logged
	/// instead of thrown to the caller.
	/// </summary>
	public class CNeuralNetworkLib
	{
		/// <summary>
		/// Runs inside the exception filter, before any unwinding, so Information.Err() in the
		/// catch body already reflects exc. It always returns true, which leaves the catch decision
		/// to FilterNativeException through the short-circuit &amp;&amp;.
		/// </summary>
		private static bool SetProjectErrorFilter(Exception exc)
		{
			ProjectData.SetProjectError(exc);
			return true;
		}

		public void InitError(string sPath, string sLogFileName)
		{
			// Starts empty; FilterNativeException fills it by ref during filtering, before the
			// catch body reads it.
			string nativeStackInfo = string.Empty;
			try
			{
				modOTError.InitError(sPath, sLogFileName);
			}
			catch (Exception exc) when (SetProjectErrorFilter(exc) && modOTError.FilterNativeException(IntPtr.Zero, ref nativeStackInfo))
			{
				// The logged stack text is the managed stack trace followed by the native
				// information gathered by the filter.
				modOTError.LogError(exc, Information.Err().Number, Information.Err().Description, exc.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + nativeStackInfo, false);
				// Resets the project error set in the filter, so a later Err() read starts clean.
				ProjectData.ClearProjectError();
			}
		}

		public bool ErrorOccurred()
		{
			// Stays false when the call throws and the catch handles it.
			bool bErrorOccurred = default;
			string nativeStackInfo = string.Empty;
			try
			{
				bErrorOccurred = modOTError.ErrorOccurred();
			}
			catch (Exception exc) when (SetProjectErrorFilter(exc) && modOTError.FilterNativeException(IntPtr.Zero, ref nativeStackInfo))
			{
				modOTError.LogError(exc, Information.Err().Number, Information.Err().Description, exc.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + nativeStackInfo, false);
				ProjectData.ClearProjectError();
			}
			return bErrorOccurred;
		}

		public void ResetError()
		{
			string nativeStackInfo = string.Empty;
			try
			{
				modOTError.ResetError();
			}
			catch (Exception exc) when (SetProjectErrorFilter(exc) && modOTError.FilterNativeException(IntPtr.Zero, ref nativeStackInfo))
			{
				modOTError.LogError(exc, Information.Err().Number, Information.Err().Description, exc.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + nativeStackInfo, false);
				ProjectData.ClearProjectError();
			}
		}

		/// <summary>
		/// Raises error -1 (solved) or -2 (not solved) and logs it through the usual handler.
		/// </summary>
		public void TestErrorHandling(bool bErrorHasBeenSolved)
		{
			string nativeStackInfo = string.Empty;
			try
			{
				// Raise always throws here, so every call of this method ends in the filter and,
				// when the filter accepts, in the logging catch.
				Information.Err().Raise(bErrorHasBeenSolved ? -1 : -2, "CNeuralNetworkLib.TestErrorHandling", "Testing error handling");
			}
			catch (Exception exc) when (SetProjectErrorFilter(exc) && modOTError.FilterNativeException(IntPtr.Zero, ref nativeStackInfo))
			{
				modOTError.LogError(exc, Information.Err().Number, Information.Err().Description, exc.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + nativeStackInfo, false);
				ProjectData.ClearProjectError();
			}
		}
	}
}
