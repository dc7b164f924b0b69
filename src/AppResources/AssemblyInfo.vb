' The runner's tests reach the module's fields and StringResources.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Runner.Tests")>
