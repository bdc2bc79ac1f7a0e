Imports System.Reflection
Imports System.Runtime.InteropServices

<Assembly: AssemblyTitle("MELVERO")> 
<Assembly: AssemblyDescription("EvvaLin Control Center API")> 
<Assembly: AssemblyCompany("EvvaLinSoftware.com")> 
<Assembly: AssemblyProduct("")> 
<Assembly: AssemblyCopyright("Copyright ©  2006")> 
<Assembly: AssemblyTrademark("")> 
<Assembly: AssemblyCulture("")> 

<Assembly: CLSCompliant(False)> 

<Assembly: AssemblyVersion("100.332.5505.17848")> 

<Assembly: ComVisible(True)>

<Assembly: AssemblyDelaySign(False)> 
