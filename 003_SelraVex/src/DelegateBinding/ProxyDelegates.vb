Namespace DelegateBinding
    Class ProxyDelegates
        Friend Shared ManifestModule As System.Reflection.Module = GetType(ProxyDelegates).Assembly.ManifestModule

        Friend Shared Sub BindDelegateFields(ByVal typemdt As Int32)
            ' Adds the TypeDef table tag, so typemdt is a row number.
            Dim tParent As Type = ManifestModule.ResolveType((&H2000000 + typemdt))
            Dim member As System.Reflection.FieldInfo
            Dim method As System.Reflection.MethodInfo
            For Each member In tParent.GetFields()
                ' Field tokens already carry &H04 in the top byte, so this sum is a MemberRef
                ' token with the field's row number.
                method = CType(ManifestModule.ResolveMethod((member.MetadataToken + &H6000000)), System.Reflection.MethodInfo)
                member.SetValue(Nothing, System.Delegate.CreateDelegate(tParent, method))
            Next
        End Sub

        Friend Delegate Sub ObjectHandler(ByVal o As Object)
    End Class
End Namespace
