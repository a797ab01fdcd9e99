Imports System.Runtime.CompilerServices

' The tests reach frm_Data through My.Forms.
<Assembly: InternalsVisibleTo("TalriVo.Tests")>
