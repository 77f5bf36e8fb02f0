' Exposes a native license library to managed code; each function body is empty because DllImport
' forwards the call into the library.
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices

Public Module PritenoSecurity
    Public HARD_LOCK_ID As String

    <DllImport("libhk_directi.dll", EntryPoint:="verifyProductLicense", CallingConvention:=CallingConvention.Cdecl)>
    Public Function verifyProductLicense(ByVal IdLicence As Integer) As IntPtr
    End Function

    ''' <summary>
    ''' The result is marshaled as a BSTR, which the runtime copies into a managed string and then
    ''' frees.
    ''' </summary>
    <DllImport("libhk_directi.dll", EntryPoint:="getSerialIdAsString", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function getSerialIdAsString() As <MarshalAs(UnmanagedType.BStr)> String
    End Function

    <DllImport("libhk_directi.dll", EntryPoint:="writeFileLicence", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function writeFileLicence(ByVal FileName As String) As Integer
    End Function

    ''' <summary>
    ''' Unlike the other entries, no calling convention is set here, so the platform default applies
    ''' instead of Cdecl.
    ''' </summary>
    <DllImport("libhk_directi.dll", EntryPoint:="finalize")>
    Public Function finalize() As Integer
    End Function

End Module
