Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

' The following GUID is for the ID of the typelib if this project is exposed to COM
<Assembly: Guid("d5e56b2c-3762-467d-a1ff-fc9eea19ada0")> 


<Assembly: InternalsVisibleTo("LimlGraphicsClientServer")>
