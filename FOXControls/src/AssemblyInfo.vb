<Assembly: Runtime.CompilerServices.InternalsVisibleTo("FOXControls.Tests")>
