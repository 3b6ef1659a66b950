''' <summary>
''' Holds one fixed GUID string constant, visible only inside this assembly.
''' </summary>
Module modGUIDs
    Friend Const ASSEMBLY_GUID = "69619DCF-28F4-4F54-9176-3FD80036BAAD"
End Module
