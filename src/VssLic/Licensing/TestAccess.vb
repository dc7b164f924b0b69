' The dialog tests drive the licence model's evaluation kind, which only the licence sets in the program.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Dialogs.Tests")>
