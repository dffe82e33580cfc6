' The tests call SQLConnectionHelper, which is Friend.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("SQLConnect.Tests")>
