' Pairs an enuPortSimCompareField value with a Boolean flag under a fixed COM Guid.
Imports System.Runtime.InteropServices

<Guid("66F38992-A3B6-4FB7-BFEE-09F71A5A5944")>
Public Structure typePortSimCompareField
   Public nField As enuPortSimCompareField
   Public bAscending As Boolean
End Structure
