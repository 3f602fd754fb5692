' Wraps a COM IStorage supplied by the caller, creating named child streams as StorageStream
' objects and committing changes; Dispose releases the COM reference once, and repeated calls skip
' the release.
Imports System.Runtime.InteropServices
Imports SelraVex

Namespace CompoundFileStorage
    Friend Class ComStorageWrapper
        Private disposed As Boolean
        Private storage As IStorage

        Public Sub New(ByVal storage As IStorage)
            Me.storage = storage
        End Sub

        Public Sub Dispose()
            If Not Me.disposed Then
                Marshal.ReleaseComObject(Me.storage)
                Me.storage = Nothing
                Me.disposed = True
            End If
            GC.SuppressFinalize(Me)
        End Sub

        Public Function CreateSubStream(ByVal streamName As String) As StorageStream
            Dim result As StorageStream
            Dim iStream As IStream = Nothing
            Try
                Const STGM_READWRITE As UInteger = &H2UI
                Const STGM_SHARE_EXCLUSIVE As UInteger = &H10UI
                ' Child streams must be opened with exclusive sharing; without STGM_CREATE, an
                ' existing stream of that name makes this call fail.
                Me.storage.CreateStream(streamName, STGM_READWRITE Or STGM_SHARE_EXCLUSIVE, 0UI, 0UI, iStream)
                Me.storage.Commit(0UI)
                result = New StorageStream(iStream)
            Catch ex As COMException
                ' On a COM failure, any stream already obtained is released and Nothing is
                ' returned, so callers must test for Nothing.
                If iStream IsNot Nothing Then
                    Marshal.ReleaseComObject(iStream)
                End If
                result = Nothing
            End Try
            Return result
        End Function

        Public Sub CommitChanges()
            Me.storage.Commit(0UI)
        End Sub
    End Class
End Namespace
