''' <summary>
''' Holds assembly-wide values: identifier strings in GUID text form, one class identifier and one
''' interface identifier for each measure type, plus one shared integer setting. Module members are
''' shared and reachable without qualification from any code in the same assembly, so nothing here
''' needs creating or initializing before use.
''' </summary>
Module modGUIDs

	''' <summary>
	''' Each measure type gets a pair of constants, a ClassId and an InterfaceId, both Friend so
	''' they are visible only inside this assembly. Const values are compiled into every place that
	''' uses them, so changing one takes effect only after the code that reads it is rebuilt.
	''' </summary>
	Friend Const CMeasureAccelerationClassId As String = "0A03F3E5-BEE7-4DDE-829F-9508C0308048"
	Friend Const CMeasureAccelerationInterfaceId As String = "2DA6DB26-8E0D-468B-A61B-68B76FC556B1"
	Friend Const CMeasureDirectionLTClassId As String = "6E5DF544-4035-49AE-95BD-F19FD439276F"
	Friend Const CMeasureDirectionLTInterfaceId As String = "E652D4D4-17DA-4DCD-B7F9-42DC389785EC"
	Friend Const CMeasureDirectionMTClassId As String = "BFD946F7-6700-42D0-BDFF-887AE0ED0870"
	Friend Const CMeasureDirectionMTInterfaceId As String = "58D85466-9839-4FD1-818E-7A18330E2DEE"
	Friend Const CMeasureDirectionSTClassId As String = "9780F576-3A07-4D0F-A273-665DF34291E6"
	Friend Const CMeasureDirectionSTInterfaceId As String = "1BC1B0EE-BE4C-4D67-BA55-BA72BBE6B140"
	Friend Const CMeasureLibClassId As String = "8A83006E-D0F7-42EB-963D-D436FBD72EC4"
	Friend Const CMeasureLibInterfaceId As String = "E706098E-A11C-4132-9D60-F36F9F88A698"
	Friend Const CMeasureNetPercentBarClassId As String = "0FE30637-70C4-42E2-8F2A-A7B0769BC030"
	Friend Const CMeasureNetPercentBarInterfaceId As String = "997180E8-3549-4421-AE91-B97819B63EBB"
	Friend Const CMeasureNetPercentClassId As String = "EDBE5686-79F7-4916-9F9D-31B9F44883D2"
	Friend Const CMeasureNetPercentInterfaceId As String = "6CC9BF61-1946-4335-9199-F176106BC532"
	Friend Const CMeasureNetPercentSessionClassId As String = "84066EC6-BC26-4189-9273-0B116DB7B8C5"
	Friend Const CMeasureNetPercentSessionInterfaceId As String = "FFC0CAF4-6D75-41A6-9680-929DB934E515"
	Friend Const CMeasureReversalLTClassId As String = "FBD4FB96-EAAC-4E4F-92B3-BF646F398CFA"
	Friend Const CMeasureReversalLTInterfaceId As String = "1BD27F05-8B74-4BD7-8E07-B30BA3127CFB"
	Friend Const CMeasureReversalMTClassId As String = "F0ABDB74-B808-43DE-97A7-7C014EE7E0E0"
	Friend Const CMeasureReversalMTInterfaceId As String = "194A9131-F3E3-448A-B011-00666B2E0552"
	Friend Const CMeasureReversalSTClassId As String = "CA9BD92A-5DED-413B-8603-97A38F805215"
	Friend Const CMeasureReversalSTInterfaceId As String = "ECD85EE2-F3B8-478A-A1B5-1F85E906DBEF"
	Friend Const CMeasureTrendLTClassId As String = "1215F211-AC7F-4CA9-97D2-A146F315B586"
	Friend Const CMeasureTrendLTInterfaceId As String = "B5E72BEF-631E-4792-8197-E58DE9408D05"
	Friend Const CMeasureTrendMTClassId As String = "1254ED79-7B07-4759-B175-23620B49DA73"
	Friend Const CMeasureTrendMTInterfaceId As String = "7313466A-CE28-4149-A61C-F87CACE3ED88"
	Friend Const CMeasureTrendSTClassId As String = "62E5D1EE-5F4A-448D-B010-51933D9E8DF1"
	Friend Const CMeasureTrendSTInterfaceId As String = "A31C63C9-FDBF-466E-B681-AA109C2CC4F4"
	Friend Const CMeasureVelocityClassId As String = "B533937C-D6B5-4229-9C9F-F9B17C90D3F2"
	Friend Const CMeasureVelocityInterfaceId As String = "C0B22117-573F-45CD-B19B-BD42C7AAB5F1"
	Friend Const CMeasureVolatilityBreakClassId As String = "F1FEA960-006E-4442-8541-9122E18048FE"
	Friend Const CMeasureVolatilityBreakInterfaceId As String = "62282145-C01B-4C50-A3E5-CF43330B098E"
	Friend Const CMeasureVolumeChangeClassId As String = "B8CB4EC8-D765-4284-B34D-A400AB19C9AE"
	Friend Const CMeasureVolumeChangeInterfaceId As String = "64533539-F90C-4FED-ACF7-DE23A1CE9259"
	''' <summary>
	''' This pair follows the same pattern as the trend pairs above but has no LT, MT or ST suffix.
	''' The interface constant ends in ID rather than Id, which does not matter because Visual Basic
	''' identifiers are not case-sensitive.
	''' </summary>
	Friend Const CMeasureTrendClassId As String = "D1012338-1470-4A96-9AC9-3BC12A45281C"
	Friend Const CMeasureTrendInterfaceID As String = "0D42C28A-3932-469D-B7B3-F28B5586E304"
	''' <summary>
	''' Unlike the constants above, this is a writable field that starts at 1. It exists once for
	''' the whole module, so an assignment anywhere in the assembly changes the value every other
	''' reader sees afterwards.
	''' </summary>
	Friend BARS_BACK As Integer = 1

End Module
