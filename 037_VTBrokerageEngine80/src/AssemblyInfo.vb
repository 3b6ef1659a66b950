' The engine's tests reach its Friend classes (the lab, game and Elite account managers, the
' broker settings' queries).
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("VTBrokerageEngine80.Tests")>
