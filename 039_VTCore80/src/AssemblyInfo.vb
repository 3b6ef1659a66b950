' The part's tests reach its dialogs (Friend forms and their controls).
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("VTCore80.Tests")>
