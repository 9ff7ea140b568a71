' The tests in tests/Settlements.Tests open the database connection the way Program does.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Settlements.Tests")>
