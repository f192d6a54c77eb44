' The editor's commands are Friend; the tests run them as the editor does, and the builder bar adds actions through them.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("FOXProject.Tests")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Foxtrot")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("FOXControls")>
