Imports System.Reflection
Imports System.Runtime.InteropServices

<Assembly: AssemblyTitle("BeldeVo")> 
<Assembly: AssemblyDescription("")> 
<Assembly: AssemblyCompany("Elneto Software")> 
<Assembly: AssemblyProduct("BeldeVo")> 
<Assembly: AssemblyCopyright("Copyright © 2018 Elneto Software")> 
<Assembly: AssemblyTrademark("")> 
<Assembly: AssemblyCulture("")> 
<Assembly: ComVisible(False)> 
<Assembly: Guid("6bd99481-72d5-449a-9f3a-c01179011fb7")> 

<Assembly: AssemblyVersion("8.2.*")>

<Assembly:AssemblyFileVersionAttribute("9.45.2.9280")>
