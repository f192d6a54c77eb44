' The editor's commands are Friend; the tests run them as the editor does.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("FOXProject.Tests")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Foxtrot")>
