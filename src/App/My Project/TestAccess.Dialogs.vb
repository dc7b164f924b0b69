' The dialog tests open the main window's dialogs and press their controls as a user does.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Dialogs.Tests")>
