Imports System.Reflection
Imports System.Runtime.InteropServices

<Assembly: AssemblyTitle("Meadow to QuickBooks Integrator")>
<Assembly: AssemblyDescription("Posts Meadow point-of-sale sales, returns, payments, taxes and purchase orders to QuickBooks Online.")>
<Assembly: AssemblyCompany("Lanmevex")>
<Assembly: AssemblyProduct("Meadow2QBO")>
<Assembly: AssemblyCopyright("Copyright © Lanmevex")>
<Assembly: ComVisible(False)>
<Assembly: AssemblyVersion("1.3.0.0")>
<Assembly: AssemblyFileVersion("1.3.0.0")>
<Assembly: Runtime.CompilerServices.InternalsVisibleTo("Meadow2QBO.Tests")>
