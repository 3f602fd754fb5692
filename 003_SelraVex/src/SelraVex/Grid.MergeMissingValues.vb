Namespace SelraVex

    Partial Public Class Grid
        Inherits UserControl

        ''' <summary>
        ''' Fills each setting target has not flagged from source, changing target in place and only
        ''' reading source. Settings target already flags are never overwritten, so when several
        ''' sources are merged one after another, the first source that has a setting wins.
        ''' </summary>
        <System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
        Private Sub MergeMissingValues(ByRef target As CellFormat, ByRef source As CellFormat)

            ' Each bit marks one value as set. Example: target.FirstFlags = 2 and source.FirstFlags = 6
            ' copies only FirstValueB, leaving target.FirstFlags = 6 and FirstValueA as target had it.
            If (target.FirstFlags And 2) = 0 AndAlso (source.FirstFlags And 2) <> 0 Then
                ' The bit is set together with the value so later merges cannot replace it.
                target.FirstFlags = CByte(target.FirstFlags Or 2)
                target.FirstValueA = source.FirstValueA
            End If

            If (target.FirstFlags And 4) = 0 AndAlso (source.FirstFlags And 4) <> 0 Then
                target.FirstFlags = CByte(target.FirstFlags Or 4)
                target.FirstValueB = source.FirstValueB
            End If

            If (target.FirstFlags And 1) = 0 AndAlso (source.FirstFlags And 1) <> 0 Then
                target.FirstFlags = CByte(target.FirstFlags Or 1)
                target.FirstValueC = source.FirstValueC
            End If

            If (target.FirstFlags And 8) = 0 AndAlso (source.FirstFlags And 8) <> 0 Then
                target.FirstFlags = CByte(target.FirstFlags Or 8)
                target.FirstValueD = source.FirstValueD
            End If

            If (target.FirstFlags And 16) = 0 AndAlso (source.FirstFlags And 16) <> 0 Then
                target.FirstFlags = CByte(target.FirstFlags Or 16)
                target.FirstValueE = source.FirstValueE
            End If

            ' SecondFlags uses all eight bits, one per value A to H. When source.SecondFlags is zero,
            ' target's second group stays unchanged.
            If (target.SecondFlags And 1) = 0 AndAlso (source.SecondFlags And 1) <> 0 Then
                target.SecondFlags = CByte(target.SecondFlags Or 1)
                target.SecondValueA = source.SecondValueA
            End If

            If (target.SecondFlags And 2) = 0 AndAlso (source.SecondFlags And 2) <> 0 Then
                target.SecondFlags = CByte(target.SecondFlags Or 2)
                target.SecondValueB = source.SecondValueB
            End If

            If (target.SecondFlags And 4) = 0 AndAlso (source.SecondFlags And 4) <> 0 Then
                target.SecondFlags = CByte(target.SecondFlags Or 4)
                target.SecondValueC = source.SecondValueC
            End If

            If (target.SecondFlags And 8) = 0 AndAlso (source.SecondFlags And 8) <> 0 Then
                target.SecondFlags = CByte(target.SecondFlags Or 8)
                target.SecondValueD = source.SecondValueD
            End If

            If (target.SecondFlags And 16) = 0 AndAlso (source.SecondFlags And 16) <> 0 Then
                target.SecondFlags = CByte(target.SecondFlags Or 16)
                target.SecondValueE = source.SecondValueE
            End If

            If (target.SecondFlags And 32) = 0 AndAlso (source.SecondFlags And 32) <> 0 Then
                target.SecondFlags = CByte(target.SecondFlags Or 32)
                target.SecondValueF = source.SecondValueF
            End If

            If (target.SecondFlags And 64) = 0 AndAlso (source.SecondFlags And 64) <> 0 Then
                target.SecondFlags = CByte(target.SecondFlags Or 64)
                target.SecondValueG = source.SecondValueG
            End If

            If (target.SecondFlags And 128) = 0 AndAlso (source.SecondFlags And 128) <> 0 Then
                target.SecondFlags = CByte(target.SecondFlags Or 128)
                target.SecondValueH = source.SecondValueH
            End If

        End Sub

    End Class

End Namespace
