' The tests in tests/Settlements.Tests (and App.Tests' database wizard test) open the database connection the way Program does.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Settlements.Tests")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("App.Tests")>
