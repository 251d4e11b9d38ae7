' The test project calls the program's modules, which are Friend like every module of the program.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("App.Tests")>
