' The tests drive the dialogs through their controls.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Search.Tests")>
