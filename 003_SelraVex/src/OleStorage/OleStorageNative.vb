' Declares ole32's StgCreateDocfile; with PreserveSig False, a failing HRESULT becomes an
' exception and the new root IStorage is returned.
Imports System.Runtime.InteropServices
Imports SelraVex

Namespace OleStorage
    Friend Class OleStorageNative
        <DllImport("ole32.dll", EntryPoint:="StgCreateDocfile", PreserveSig:=False)>
        Friend Shared Function StgCreateDocfile(<MarshalAs(UnmanagedType.LPWStr)> ByVal name As String, ByVal mode As UInteger, ByVal reserved As UInteger) As IStorage
        End Function
    End Class
End Namespace
