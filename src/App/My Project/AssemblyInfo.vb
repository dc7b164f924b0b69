Imports System.Runtime.CompilerServices

<Assembly: InternalsVisibleTo("MainWindow.Tests")>
