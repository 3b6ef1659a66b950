' The part's tests reach the IDE's form (CIDE.mfrmIDE is Friend).
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("VTVBA80.Tests")>
