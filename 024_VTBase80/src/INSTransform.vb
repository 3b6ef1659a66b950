''' <summary>
''' Receives one notification carrying four Single multipliers, one each for height, radius, roof
''' color and body color.
''' </summary>
<System.Runtime.InteropServices.Guid("DDAC5DBB-4E47-47B6-ADB4-73994B199D82")> _
Public Interface INSTransform

    Sub MultiplierChanged(ByVal fHeightMultiplier As Single, ByVal fRadiusMultiplier As Single, ByVal fRoofColorMultiplier As Single, ByVal fBodyColorMultiplier As Single)

End Interface
