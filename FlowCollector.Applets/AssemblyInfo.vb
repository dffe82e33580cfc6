' The tests call ServiceInstallerAPI, which is Friend.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Applets.Tests")>
