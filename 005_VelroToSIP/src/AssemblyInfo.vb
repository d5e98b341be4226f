' The tests drive the Friend SIPTransactionLayer directly.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("XScreen.Tests")>
