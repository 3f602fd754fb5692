' Binds ole32's StgCreateDocfile so managed code can create a compound file and receive its root
' storage.
Imports System.Runtime.InteropServices

Namespace CompoundFileInterop
    Friend Class CompoundFileNative
        ''' <summary>
        ''' PreserveSig False makes a failing HRESULT throw an exception and turns the native
        ''' out-parameter into the returned IStorage.
        ''' </summary>
        <DllImport("ole32.dll", EntryPoint:="StgCreateDocfile", PreserveSig:=False)> _
        Friend Shared Function StgCreateDocfile( _
        <MarshalAs(UnmanagedType.LPWStr)> ByVal pwcsName As String, _
        ByVal grfMode As UInteger, _
        ByVal reserved As UInteger) _
        As SelraVex.IStorage

        End Function
    End Class
End Namespace
