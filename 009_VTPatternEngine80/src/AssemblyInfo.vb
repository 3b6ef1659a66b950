' The licensed pattern dialog (frmPatternsCPRM3) is the engine's own; its tests open it as the
' engine does once the licence check has passed.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("VTPatternEngine80.Tests")>
