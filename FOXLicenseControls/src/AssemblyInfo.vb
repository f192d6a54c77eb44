<Assembly: Runtime.CompilerServices.InternalsVisibleTo("FOXLicenseControls.Tests")>
