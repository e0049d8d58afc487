Imports System.Reflection
Imports System.Runtime.InteropServices

' 有关程序集的常规信息通过以下
' 特性集控制. 更改这些特性值可修改
' 与程序集关联的信息。

' 查看程序集特性的值

<Assembly: AssemblyTitle("CommonUtility 通用工具库类")> 
<Assembly: AssemblyDescription("CommonUtility 通用工具库类")> 
<Assembly: AssemblyCompany("BelraRia")> 
<Assembly: AssemblyProduct("桌面软件通用工具类")> 
<Assembly: AssemblyCopyright("Copyright ©  2014")> 
<Assembly: AssemblyTrademark("")> 

<Assembly: ComVisible(False)>

<Assembly: AssemblyVersion("1.0.0.0")> 
<Assembly: AssemblyFileVersion("1.0.0.0")> 
