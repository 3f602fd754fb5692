Namespace SelraVex.Messages
    ''' <summary>
    ''' Cell storage blocks on the grid's native heap, and the registry names of the licence check.
    ''' Those names are hidden strings at offsets the first commit does not record; the offsets
    ''' below lie under the lowest recorded one (774).
    ''' </summary>
    Friend Module MessageTable
        Public ReadOnly RegistryKeyPath As String = StringTable.GetString(0)
        Public ReadOnly LegacyRegistryKeyPath As String = StringTable.GetString(2)
        Public ReadOnly LicenseValueName As String = StringTable.GetString(4)
        Public ReadOnly RevokedKeysPath As String = StringTable.GetString(6)
        Public ReadOnly RevokedKeysValueName As String = StringTable.GetString(8)
        Public ReadOnly INVARIANT_CURRENCY_SYMBOL As String = Globalization.CultureInfo.InvariantCulture.NumberFormat.CurrencySymbol

        ''' <summary>
        ''' Returns a zero-filled block of size bytes from heap, or IntPtr.Zero when it fails.
        ''' </summary>
        Public Function AllocBlock(ByVal heap As IntPtr, ByVal size As Integer) As IntPtr
            Return NativeInterop.NativeMethods.HeapAlloc(heap, 8, size)
        End Function

        ''' <summary>
        ''' Frees block and returns IntPtr.Zero for the caller to store in its place.
        ''' </summary>
        Public Function FreeBlock(ByVal heap As IntPtr, ByVal block As IntPtr) As IntPtr
            NativeInterop.NativeMethods.HeapFree(heap, 0, block)
            Return IntPtr.Zero
        End Function
    End Module
End Namespace
