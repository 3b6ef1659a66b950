/*
 * Declares the dispatch interface bound to CPatternsLib's COM registration, fixing each method's
 * DispId for late-bound callers.
 */
using System;
using System.Runtime.InteropServices;

namespace VTPatterns80
{
    public partial class CPatternsLib
    {
        [ComVisible(true)]
        [Guid("0A09C671-B6B3-4BE9-ADED-64E5AEDEFAB1")]
        public interface _CPatternsLib
        {
            /// <summary>
            /// Late-bound clients call by these numbers, so they must stay stable.
            /// </summary>
            [DispId(1)]
            void InitError(string sPath, string sLogFileName);
            [DispId(2)]
            bool ErrorOccurred();
            [DispId(3)]
            void ResetError();
            [DispId(4)]
            void TestErrorHandling(bool bErrorHasBeenSolved);
        }
    }
}
