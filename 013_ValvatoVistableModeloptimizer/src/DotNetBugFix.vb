' Sets the floating-point control word through the C runtime's _controlfp to 53-bit precision with
' every floating-point exception masked and the other control bits cleared.
Imports System.Runtime.InteropServices

Module DotNetBugFix
   <DllImport("msvcr70.dll", EntryPoint:="_controlfp", CallingConvention:=CallingConvention.Cdecl)>
   Public Function _controlfp(ByVal n As Integer, ByVal mask As Integer) As Integer
   End Function


   Sub ResetFPCR()
      Const _MCW_EM As Integer = &H8001F
      Const _PC_53 As Integer = &H10000
      _controlfp(_PC_53 Or _MCW_EM, &HFFFFF)
   End Sub
End Module
