' The pattern systems that call this library's helpers are built into it; its tests call them as
' those systems do.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("VTPatternSystemsThree80.Tests")>
