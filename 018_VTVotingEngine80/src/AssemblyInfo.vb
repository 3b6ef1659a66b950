' The probes and the stops block's settings are the part's own (Friend); its tests open them.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("VTVotingEngine80.Tests")>
