' Holds field codes with matching values for COM, the values passed as a SAFEARRAY of VARIANTs.
Imports System.Runtime.InteropServices

<Guid("2A079A48-C2CF-4465-85A3-B6D77ECCC895")>
Public Structure t_RTFieldChange
   Public nNumFields As Short
   Public anFields() As enuField
   <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_VARIANT)>
   Public aoValues() As Object
   ''' <summary>
   ''' VariantBool marshals the flag as a COM VARIANT_BOOL, where True is -1.
   ''' </summary>
   <MarshalAs(UnmanagedType.VariantBool)>
   Public bCorrection As Boolean
End Structure
