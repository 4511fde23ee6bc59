' Lets the tests reach the forms' controls and the tray, which the designer declares Friend.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("SkateClient.Tests")>
