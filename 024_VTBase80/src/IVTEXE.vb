' Init takes an IVTMDIMain; CreateMainForm returns an IVTMDIMainUI.
Imports System.Runtime.InteropServices

<Guid("8FA5BD6D-C879-4F97-BC3D-488C87272094")> _
Public Interface IVTEXE

    Sub Init(ByVal oConverted As IVTMDIMain)
    Function CreateMainForm() As IVTMDIMainUI

End Interface
