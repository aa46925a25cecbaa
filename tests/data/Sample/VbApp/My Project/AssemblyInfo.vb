Imports System.Reflection

<Assembly: AssemblyTitle("VbApp")>
