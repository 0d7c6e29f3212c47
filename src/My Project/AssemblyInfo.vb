Imports System.Reflection
Imports System.Runtime.InteropServices

<Assembly: AssemblyTitle("Analyzing Promotions")>
<Assembly: AssemblyDescription("")>
<Assembly: AssemblyProduct("Analyzing Promotions")>
<Assembly: ComVisible(False)>
<Assembly: AssemblyVersion("1.0.0.0")>
<Assembly: AssemblyFileVersion("1.0.0.0")>
<Assembly: Runtime.CompilerServices.InternalsVisibleTo("AnalyzingPromotions.Tests")>
