''' <summary>
''' The assembly of the voting engine's images: callers find it through this class and read its
''' manifest resources, the icons Long.ico, Short.ico and X.ico (a long signal, a short signal,
''' no signal).
''' </summary>
Public Class VotingEngineResource
End Class
