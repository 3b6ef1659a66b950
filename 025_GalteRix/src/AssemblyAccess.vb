' The library's tests reach its internal state (the list manager, the stores) as the program does.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("GalteRix.Tests")>
