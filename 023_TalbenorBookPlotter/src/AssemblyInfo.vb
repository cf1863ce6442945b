Imports System.Reflection

<Assembly: AssemblyTitle("Talbenor.BookPlotter")> 
<Assembly: AssemblyDescription("Library that creates a PDF given input parameters")> 
<Assembly: AssemblyCompany("Talbenor Ltd")> 
<Assembly: AssemblyProduct("GeoProduce")> 
<Assembly: AssemblyCopyright("Talbenor Ltd")> 
<Assembly: AssemblyTrademark("Talbenor Ltd")> 
<Assembly: AssemblyCulture("")> 

<Assembly: CLSCompliant(False)> 

<Assembly: Reflection.AssemblyVersion("9.1.1798.32")> 
<Assembly: Reflection.AssemblyFileVersion("9.1")> 
