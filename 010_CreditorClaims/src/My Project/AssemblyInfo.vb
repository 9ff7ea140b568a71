Imports System.Reflection
Imports System.Runtime.InteropServices

' The program's name and version: the settings updater, the mutex names and the version the
' database updates compare read them (the newest release the database updates know).
<Assembly: AssemblyTitle("Помощник арбитражного управляющего")>
<Assembly: AssemblyProduct("GARTARO")>
<Assembly: ComVisible(False)>
<Assembly: AssemblyVersion("6.4.0.3")>
<Assembly: AssemblyFileVersion("6.4.0.3")>
' The tests (tests/App.Tests) reach the program's Friend classes.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("App.Tests")>
