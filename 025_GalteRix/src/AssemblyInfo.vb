Imports System
Imports System.Reflection

' General Information about an assembly is controlled through the following 
' set of attributes. Change these attribute values to modify the information
' associated with an assembly.

' Review the values of the assembly attributes

<Assembly: AssemblyTitle("GalteRix.dll")> 
<Assembly: AssemblyDescription("Meldenix, Inc. - GalteRix.dll")> 
<Assembly: AssemblyCompany("Meldenix Inc.")> 
<Assembly: AssemblyProduct("Value Trend")> 
<Assembly: AssemblyCopyright("Copyright © Meldenix, Inc. 2010")> 
<Assembly: AssemblyTrademark("")> 

<Assembly: AssemblyVersion("8.3.53.0")> 
