''' <summary>
''' Holds fixed identifier strings as Friend constants: one ProgID naming a class in another
''' component, one assembly GUID, and class, interface and event GUID strings. mdiMain and
''' frmDirectX each have class, interface and event IDs. CCtrlWalkForward, CCtrlSignalWatch and
''' CTesting have class and interface IDs only. No constant has an As clause, so each one's type
''' comes from its string literal.
''' </summary>
Friend Module modGUIDs

    Friend Const PROGID_VB60DLL = "VTVelmeVikDLL80.CVTLaunch"

    Friend Const ASSEMBLY_GUID = "7D7689CD-3D20-4846-A27D-72F53EDF469A"

    Friend Const mdiMain_ClassID = "5E31A5A9-24ED-4FB1-9C44-DFA4A0867C91"
    Friend Const mdiMain_InterfaceID = "42307337-2AFE-480D-8884-723378016B7C"
    Friend Const mdiMain_EventID = "FAF4BAEE-9764-424B-B376-9AF8048430CF"
    Friend Const frmDirectX_ClassID = "0CF12D13-4F3E-43AA-A3B2-33ED0824667B"
    Friend Const frmDirectX_InterfaceID = "D34413A3-DCAA-4517-B530-98DB0D32C7C9"
    Friend Const frmDirectX_EventID = "090F8E2D-B3AA-4EB2-9916-08B682B6DBA7"
    Friend Const CCtrlWalkForwardClassID = "B176D12B-DAEC-44C3-927C-51AD010AC592"
    Friend Const CCtrlWalkForwardInterfaceID = "696C1CDF-6FCA-49C3-BA57-7ED6A696520B"
    Friend Const CCtrlSignalWatchClassID = "8787F10C-3A8C-44CC-BED7-5B592B763CB1"
    Friend Const CCtrlSignalWatchInterfaceID = "8E4B438D-1435-424F-86CF-1A401A3A370F"
    Friend Const CTestingClassID = "65EC8EF8-B52E-4675-92A1-C7EBC8CF6DB3"
    Friend Const CTestingInterfaceID = "78C5D2D1-7020-4E3A-8DD9-7AC681E9D953"
End Module
