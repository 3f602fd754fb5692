Namespace SelraVex

    Partial Public Class Grid
        Inherits UserControl

        ''' <summary>
        ''' Fills each setting e has not flagged from m, changing e in place and only reading m.
        ''' Settings e already flags are never overwritten, so when several sources are merged one
        ''' after another, the first source that has a setting wins.
        ''' </summary>
        <System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
        Private Sub MergeMissingValues(ByRef e As CellFormat, ByRef m As CellFormat)

            ' Each bit marks one value as set. Example: e.FirstFlags = 2 and m.FirstFlags = 6
            ' copies only FirstValueB, leaving e.FirstFlags = 6 and FirstValueA as e had it.
            If (e.FirstFlags And 2) = 0 AndAlso (m.FirstFlags And 2) <> 0 Then
                ' The bit is set together with the value so later merges cannot replace it.
                e.FirstFlags = CByte(e.FirstFlags Or 2)
                e.FirstValueA = m.FirstValueA
            End If

            If (e.FirstFlags And 4) = 0 AndAlso (m.FirstFlags And 4) <> 0 Then
                e.FirstFlags = CByte(e.FirstFlags Or 4)
                e.FirstValueB = m.FirstValueB
            End If

            If (e.FirstFlags And 1) = 0 AndAlso (m.FirstFlags And 1) <> 0 Then
                e.FirstFlags = CByte(e.FirstFlags Or 1)
                e.FirstValueC = m.FirstValueC
            End If

            If (e.FirstFlags And 8) = 0 AndAlso (m.FirstFlags And 8) <> 0 Then
                e.FirstFlags = CByte(e.FirstFlags Or 8)
                e.FirstValueD = m.FirstValueD
            End If

            If (e.FirstFlags And 16) = 0 AndAlso (m.FirstFlags And 16) <> 0 Then
                e.FirstFlags = CByte(e.FirstFlags Or 16)
                e.FirstValueE = m.FirstValueE
            End If

            ' SecondFlags uses all eight bits, one per value A to H. When m.SecondFlags is zero,
            ' e's second group stays unchanged.
            If (e.SecondFlags And 1) = 0 AndAlso (m.SecondFlags And 1) <> 0 Then
                e.SecondFlags = CByte(e.SecondFlags Or 1)
                e.SecondValueA = m.SecondValueA
            End If

            If (e.SecondFlags And 2) = 0 AndAlso (m.SecondFlags And 2) <> 0 Then
                e.SecondFlags = CByte(e.SecondFlags Or 2)
                e.SecondValueB = m.SecondValueB
            End If

            If (e.SecondFlags And 4) = 0 AndAlso (m.SecondFlags And 4) <> 0 Then
                e.SecondFlags = CByte(e.SecondFlags Or 4)
                e.SecondValueC = m.SecondValueC
            End If

            If (e.SecondFlags And 8) = 0 AndAlso (m.SecondFlags And 8) <> 0 Then
                e.SecondFlags = CByte(e.SecondFlags Or 8)
                e.SecondValueD = m.SecondValueD
            End If

            If (e.SecondFlags And 16) = 0 AndAlso (m.SecondFlags And 16) <> 0 Then
                e.SecondFlags = CByte(e.SecondFlags Or 16)
                e.SecondValueE = m.SecondValueE
            End If

            If (e.SecondFlags And 32) = 0 AndAlso (m.SecondFlags And 32) <> 0 Then
                e.SecondFlags = CByte(e.SecondFlags Or 32)
                e.SecondValueF = m.SecondValueF
            End If

            If (e.SecondFlags And 64) = 0 AndAlso (m.SecondFlags And 64) <> 0 Then
                e.SecondFlags = CByte(e.SecondFlags Or 64)
                e.SecondValueG = m.SecondValueG
            End If

            If (e.SecondFlags And 128) = 0 AndAlso (m.SecondFlags And 128) <> 0 Then
                e.SecondFlags = CByte(e.SecondFlags Or 128)
                e.SecondValueH = m.SecondValueH
            End If

        End Sub

    End Class

End Namespace
