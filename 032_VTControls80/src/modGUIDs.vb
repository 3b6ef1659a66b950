''' <summary>
''' COM identifiers for the ComClass attributes in this assembly, with a class, interface and event
''' ID for each class. Registered clients find the types by these values, so changing one breaks
''' them until they are registered again.
''' </summary>
Module modGUIDs
''' <summary>
''' These are declared Const rather than ReadOnly because arguments to an attribute such as ComClass
''' must be compile-time constants. Friend keeps them inside this assembly, so only the attribute
''' metadata carries them to COM.
''' </summary>
Friend Const CControlButtonClassID As String = "9A2E7FF6-CB44-494D-A649-C0EB43774BF2"
Friend Const CControlButtonInterfaceID As String = "3EEE78E7-92DD-4715-8CA7-04FB03EDAEB1"
''' <summary>
''' Each group is ordered class, interface, event, matching the order of the ComClassAttribute
''' constructor's arguments. The event ID names the source interface that COM clients connect to in
''' order to receive the class's events.
''' </summary>
Friend Const CControlButtonEventID As String = "BBE6B5F8-CA2F-43CB-BD62-6C2947012FB0"

''' <summary>
''' Within a group the three values must differ from one another and from every other GUID in this
''' module. If two types shared one, their registry entries would overwrite each other.
''' </summary>
Friend Const CControlCheckboxClassID As String = "730E2FAD-1689-492F-BE4D-F69A29B06EF0"
Friend Const CControlCheckboxInterfaceID As String = "055018D9-A93C-44B5-949C-D300CEFE8E61"
Friend Const CControlCheckboxEventID As String = "E72713A4-2FEA-495B-BBFF-20DD6A3F5FE7"

Friend Const CControlClockClassID As String = "1E3B29EC-2F09-4C37-974E-E0B334D8FA43"
Friend Const CControlClockInterfaceID As String = "616CA11E-C9F8-4534-8D83-DB77C707DDCB"
Friend Const CControlClockEventID As String = "E1F68573-617B-45FA-BD66-16E7F97D685D"

''' <summary>
''' A new control gets its own group of three freshly generated values. Copying an existing group
''' and editing only part of it would leave a duplicate.
''' </summary>
Friend Const CControlComboBoxClassID As String = "7744666C-C820-4D15-BE1A-058199C30A56"
Friend Const CControlComboBoxInterfaceID As String = "18C78B2E-33A9-4878-81A0-6C91C3147C41"
Friend Const CControlComboBoxEventID As String = "29F85567-3496-4A75-8E11-20285F979420"

Friend Const CControlDisplayColorsClassID As String = "04DF169E-1233-43CB-AA02-445E0A2E121A"
Friend Const CControlDisplayColorsInterfaceID As String = "7508A341-1B11-4439-9C8C-B3CA34563B23"
Friend Const CControlDisplayColorsEventID As String = "BA4FBCFC-7CB7-4977-89B8-FFFFE37148DA"

Friend Const CControlFrameClassID As String = "D9D35248-6C70-4D0A-A906-B0A5B5FA8DEB"
Friend Const CControlFrameInterfaceID As String = "CEFBACF3-63FA-40FA-B18E-958B45242442"
Friend Const CControlFrameEventID As String = "A50605A9-A204-4374-96BB-4AC778EFF926"

''' <summary>
''' The grid and the world grid are separate COM types with unrelated IDs. Registering one does not
''' make the other reachable.
''' </summary>
Friend Const CControlGridClassID As String = "00ADEBFD-819F-488C-ADFA-1E9A872CAF98"
Friend Const CControlGridInterfaceID As String = "46A7F26F-58A1-4017-8A23-F0B73CB48382"
Friend Const CControlGridEventID As String = "65DD0FCC-E984-4C47-84C7-854E0EBC73AF"

Friend Const CControlHScrollbarClassID As String = "45AAD7C4-E7DC-4549-9C0E-807E4EBC822D"
Friend Const CControlHScrollbarInterfaceID As String = "735D5A1E-118C-4F56-9059-2CF974AF49AB"
Friend Const CControlHScrollbarEventID As String = "E6B6DA09-DA60-4150-986E-E1607F7F4CF3"

Friend Const CControlLabelClassID As String = "52A67E58-6160-40B9-96F8-31F5FDD7FB16"
Friend Const CControlLabelInterfaceID As String = "C4C57BCF-8339-4034-B884-E08FE478E58A"
Friend Const CControlLabelEventID As String = "6CBBB763-5718-4761-AC71-E2B67F3413D4"

''' <summary>
''' A value's position in the group decides its role. Passing the interface ID where the class ID is
''' expected would publish the interface under the coclass's identity.
''' </summary>
Friend Const CControlOptionButtonClassID As String = "405E98A8-887B-4782-9E54-A2939423E005"
Friend Const CControlOptionButtonInterfaceID As String = "5703B3FF-3341-4285-8A6F-4196EFB3717E"
Friend Const CControlOptionButtonEventID As String = "1012B24D-7E29-41DA-BD9F-716205A6C0B0"

Friend Const CControlStatusbarClassID As String = "41E701A4-E5C0-419F-B3B1-D0F4A3EDC7AA"
Friend Const CControlStatusbarInterfaceID As String = "E362E2FB-0D81-4FF3-B034-CB4F06DB05D4"
Friend Const CControlStatusbarEventID As String = "17481F7D-760C-4F65-8B6B-E6B3F8775041"

Friend Const CControlVScrollbarClassID As String = "F4EC0F7F-6633-49F4-BA1E-6DCAA1160FE3"
Friend Const CControlVScrollbarInterfaceID As String = "D058F188-4718-4A6B-9337-E28AAF29E67D"
Friend Const CControlVScrollbarEventID As String = "91F25521-4472-4DBE-B923-1B74DE0BA077"

''' <summary>
''' The values are compared as GUIDs, not as text, so letter case does not change which type they
''' identify.
''' </summary>
Friend Const CControlWorldGridClassID As String = "6901C74B-2396-40D1-B6C4-92732C731FF4"
Friend Const CControlWorldGridInterfaceID As String = "E444C533-6019-479F-A227-029C62BC3FDC"
Friend Const CControlWorldGridEventID As String = "26D12FE3-C46F-40FF-86AC-0D910EA7888C"

''' <summary>
''' Used by the ComClass attribute on CVTControlsLib.
''' </summary>
Friend Const CVTControlsLibClassID As String = "FFB8A425-0735-4E36-B018-0C477A3AD593"
''' <summary>
''' The summary above mentions only the class ID, but ComClass on CVTControlsLib uses this interface
''' ID and the following event ID as well.
''' </summary>
Friend Const CVTControlsLibInterfaceID As String = "AF5A7E94-718F-4F21-803F-48D567521A88"
Friend Const CVTControlsLibEventID As String = "5D95548F-1448-4FE0-97B8-F22027A112F5"

''' <summary>
''' CTexturedSquare's group follows the same class, interface, event order as the control groups.
''' </summary>
Friend Const CTexturedSquareClassID As String = "9F2E66B7-3406-4854-A80B-291A8C74A35B"
Friend Const CTexturedSquareInterfaceID As String = "B35DBDF3-4A6C-40BA-A45E-F468C6757C89"
Friend Const CTexturedSquareEventID As String = "331D81F7-E71D-405D-AC8D-8628E5DE42CC"

''' <summary>
''' Must equal the Guid attribute on IVTControls, which repeats this literal, so change both
''' together.
''' </summary>
Friend Const IVTControls_GUID As String = "213BB168-3458-4ECB-8DF5-8E6AA11B7A55"
''' <summary>
''' Must equal the Guid attribute on IVTControlsClient, which repeats this literal.
''' </summary>
Friend Const IVTControlsClient_GUID As String = "06D99490-51B0-4DCF-8BAA-99E67ECC3481"
End Module
