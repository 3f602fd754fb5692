Imports System.Runtime.InteropServices

Namespace Interop
    Class StorageInterop
        ''' <summary>
        ''' PreserveSig False makes a failing HRESULT throw instead of returning a code.
        ''' </summary>
        <DllImport("ole32.dll", EntryPoint:="StgCreateDocfile", PreserveSig:=False)> Friend Shared Function CreateDocfile(<MarshalAs(UnmanagedType.LPWStr)> ByVal name As String, ByVal mode As UInt32, ByVal reserved As UInt32) As SelraVex.IStorage
        End Function
    End Class
End Namespace
