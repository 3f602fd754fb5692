' Holds two pieces of the grid's behaviour: turning property name/value text pairs into a
' CellFormat, and attaching the grid to a data source through the form's binding context.
' ApplyCellProperty matches the name against string-table entries and writes one or more fields of
' the format. Each field it writes is recorded as a bit in FirstFlags or SecondFlags, so a caller
' can tell which fields were actually given. RebindCurrencyManager keeps _currencyManager in step
' with _dataSource and _dataMember, moving the event handlers from the old manager to the new one,
' and then always calls UpdateBindingFlags and BindGridHelper.
Namespace SelraVex
Partial Public Class Grid
    Inherits UserControl

#Region "Variables"
    ''' <summary>
    ''' Together with _dataMember, the key passed to BindingContext in RebindCurrencyManager; when
    ''' Nothing, the grid is left without a currency manager.
    ''' </summary>
    Dim _dataSource As Object
    Dim _dataMember As String
#End Region

#Region "Subroutines and Functions"

    ''' <summary>
    ''' Fills one field of format from a single name/value pair and sets its bit in FirstFlags or
    ''' SecondFlags. Bits already set are never cleared, so calling this once per pair builds up a
    ''' format. A name that matches no case leaves format unchanged. format is ByRef, so the caller
    ''' sees the changes even if CellFormat is a value type.
    ''' </summary>
    Private Sub ApplyCellProperty(ByRef format As CellFormat, ByVal PropertyName As String, ByVal Value As String)

        Select Case PropertyName
            Case StringTable.GetString(50168)
                ' A value that starts with the marker is read as hexadecimal RGB digits. Any other
                ' value is treated as a named colour.
                If Value.Substring(0, 1) = StringTable.GetString(50182) Then
                    Dim sHex As String
                    sHex = Value.Substring(1)

                    ' The prefixed digits are tested with IsNumeric first, so text that does not
                    ' parse is skipped and neither SecondValueA nor bit 1 is set.
                    If IsNumeric(StringTable.GetString(50188) & sHex) Then
                        ' A padding string is appended and only the first six characters are kept,
                        ' so a shorter value is filled out before it is cut into three
                        ' two-character slices.
                        sHex = Strings.Left(sHex & StringTable.GetString(50196), 6) 'sometimes MS Excel uses only 3 characters for RGB
                        ' Characters 0-1, 2-3 and 4-5 are each parsed with a prefix by Val and
                        ' passed to FromArgb as red, green and blue.
                        format.SecondValueA = System.Drawing.Color.FromArgb(Val(StringTable.GetString(50212) & sHex.Substring(0, 2)), Val(StringTable.GetString(50220) & sHex.Substring(2, 2)), Val(StringTable.GetString(50228) & sHex.Substring(4, 2)))
                        ' Bit 1 marks SecondValueA as set, just as bit 2 marks SecondValueB in the
                        ' next case.
                        format.SecondFlags = format.SecondFlags Or 1
                    End If
                Else
                    Try
                        format.SecondValueA = System.Drawing.Color.FromName(Value)
                        format.SecondFlags = format.SecondFlags Or 1
                    Catch ex As Exception

                    End Try
                End If


            ' Same parsing as the case above, but it writes SecondValueB and bit 2.
            Case StringTable.GetString(50236)
                If Value.Substring(0, 1) = StringTable.GetString(50260) Then
                    Dim sHex As String
                    sHex = Value.Substring(1)
                    If IsNumeric(StringTable.GetString(50266) & sHex) Then
                        sHex = Strings.Left(sHex & StringTable.GetString(50274), 6) 'sometimes MS Excel uses only 3 characters for RGB
                        format.SecondValueB = System.Drawing.Color.FromArgb(Val(StringTable.GetString(50290) & sHex.Substring(0, 2)), Val(StringTable.GetString(50298) & sHex.Substring(2, 2)), Val(StringTable.GetString(50306) & sHex.Substring(4, 2)))
                        format.SecondFlags = format.SecondFlags Or 2
                    End If
                Else
                    Try
                        format.SecondValueB = System.Drawing.Color.FromName(Value)
                        format.SecondFlags = format.SecondFlags Or 2
                    Catch ex As Exception
                    End Try
                End If

            Case StringTable.GetString(50314)
                ' The value is mapped to code 0, 2 or 3, and any other value falls back to 1. Bit
                ' 4 is set even for the fallback.
                Select Case Value
                    Case StringTable.GetString(50338)
                        format.SecondValueC = 0
                    Case StringTable.GetString(50356)
                        format.SecondValueC = 2
                    Case StringTable.GetString(50372)
                        format.SecondValueC = 3
                    Case Else
                        format.SecondValueC = 1
                End Select
                format.SecondFlags = format.SecondFlags Or 4 ' HorizontalAlignment
            Case StringTable.GetString(50386)
                ' The value is mapped to code 0, 4 or 12, and anything else gives 8. Bit 8 is set
                ' in every case.
                Select Case Value
                    Case StringTable.GetString(50418)
                        format.SecondValueD = 0
                    Case StringTable.GetString(50436)
                        format.SecondValueD = 4
                    Case StringTable.GetString(50446)
                        format.SecondValueD = 12
                    Case Else
                        format.SecondValueD = 8
                End Select
                format.SecondFlags = format.SecondFlags Or 8 ' VerticalAlignment
            Case StringTable.GetString(50462)
                ' This case sets all four sides at once. SecondValueE to SecondValueH share one
                ' code, and 240 = 16+32+64+128 sets the bits of all four.
                If (Value = StringTable.GetString(50478)) Then
                    format.SecondValueE = 0
                    format.SecondValueF = 0
                    format.SecondValueG = 0
                    format.SecondValueH = 0
                    format.SecondFlags = format.SecondFlags Or 240
                Else
                    Dim bHasTop As Boolean
                    Dim sBorders() As String
                    ' The value must split into at least two parts. The first part only decides
                    ' bHasTop, and the second picks the code: 0, 3, or else 1 with bHasTop and 2
                    ' without it. With fewer than two parts nothing is written and no bit is set.
                    sBorders = Split(Value, StringTable.GetString(50490))
                    If UBound(sBorders) >= 1 Then
                        If sBorders(0) = StringTable.GetString(50496) Then bHasTop = True
                        Select Case sBorders(1)
                            Case StringTable.GetString(50508), StringTable.GetString(50520)
                                format.SecondValueE = 0
                                format.SecondValueF = 0
                                format.SecondValueG = 0
                                format.SecondValueH = 0
                            Case StringTable.GetString(50536), StringTable.GetString(50552), StringTable.GetString(50568)
                                format.SecondValueE = 3
                                format.SecondValueF = 3
                                format.SecondValueG = 3
                                format.SecondValueH = 3
                            Case Else
                                If (bHasTop) Then
                                    format.SecondValueE = 1
                                    format.SecondValueF = 1
                                    format.SecondValueG = 1
                                    format.SecondValueH = 1
                                Else
                                    format.SecondValueE = 2
                                    format.SecondValueF = 2
                                    format.SecondValueG = 2
                                    format.SecondValueH = 2
                                End If
                        End Select
                        format.SecondFlags = format.SecondFlags Or 240
                    End If
                End If
            ' Same scheme as the case above, but for SecondValueE only (bit 16). The next three
            ' cases do the same for F (32), G (64) and H (128).
            Case StringTable.GetString(50588)
                If (Value = StringTable.GetString(50614)) Then
                    format.SecondValueE = 0
                    format.SecondFlags = format.SecondFlags Or 16
                Else
                    Dim bHasTop As Boolean
                    Dim sBorders() As String
                    sBorders = Split(Value, StringTable.GetString(50626))
                    If UBound(sBorders) >= 1 Then
                        If sBorders(0) = StringTable.GetString(50632) Then bHasTop = True
                        Select Case sBorders(1)
                            Case StringTable.GetString(50644), StringTable.GetString(50656)
                                format.SecondValueE = 0
                            Case StringTable.GetString(50672), StringTable.GetString(50688), StringTable.GetString(50704)
                                format.SecondValueE = 3
                            Case Else
                                If (bHasTop) Then
                                    format.SecondValueE = 1
                                Else
                                    format.SecondValueE = 2
                                End If
                        End Select
                        format.SecondFlags = format.SecondFlags Or 16
                    End If
                End If
            ' Writes only SecondValueF and bit 32, using the same split and code rules.
            Case StringTable.GetString(50724)
                If (Value = StringTable.GetString(50748)) Then
                    format.SecondValueF = 0
                    format.SecondFlags = format.SecondFlags Or 32
                Else
                    Dim bHasTop As Boolean
                    Dim sBorders() As String
                    sBorders = Split(Value, StringTable.GetString(50760))
                    If UBound(sBorders) >= 1 Then
                        If sBorders(0) = StringTable.GetString(50766) Then bHasTop = True
                        Select Case sBorders(1)
                            Case StringTable.GetString(50778), StringTable.GetString(50790)
                                format.SecondValueF = 0
                            Case StringTable.GetString(50806), StringTable.GetString(50822), StringTable.GetString(50838)
                                format.SecondValueF = 3
                            Case Else
                                If (bHasTop) Then
                                    format.SecondValueF = 1
                                Else
                                    format.SecondValueF = 2
                                End If
                        End Select
                        format.SecondFlags = format.SecondFlags Or 32
                    End If
                End If
            ' Writes only SecondValueG and bit 64, using the same split and code rules.
            Case StringTable.GetString(50858)
                If (Value = StringTable.GetString(50886)) Then
                    format.SecondValueG = 0
                    format.SecondFlags = format.SecondFlags Or 64
                Else
                    Dim bHasTop As Boolean
                    Dim sBorders() As String
                    sBorders = Split(Value, StringTable.GetString(50898))
                    If UBound(sBorders) >= 1 Then
                        If sBorders(0) = StringTable.GetString(50904) Then bHasTop = True
                        Select Case sBorders(1)
                            Case StringTable.GetString(50916), StringTable.GetString(50928)
                                format.SecondValueG = 0
                            Case StringTable.GetString(50944), StringTable.GetString(50960), StringTable.GetString(50976)
                                format.SecondValueG = 3
                            Case Else
                                If (bHasTop) Then
                                    format.SecondValueG = 1
                                Else
                                    format.SecondValueG = 2
                                End If
                        End Select
                        format.SecondFlags = format.SecondFlags Or 64
                    End If
                End If
            ' Writes only SecondValueH and bit 128, using the same split and code rules.
            Case StringTable.GetString(50996)
                If (Value = StringTable.GetString(51026)) Then
                    format.SecondValueH = 0
                    format.SecondFlags = format.SecondFlags Or 128
                Else
                    Dim bHasTop As Boolean
                    Dim sBorders() As String
                    sBorders = Split(Value, StringTable.GetString(51038))
                    If UBound(sBorders) >= 1 Then
                        If sBorders(0) = StringTable.GetString(51044) Then bHasTop = True
                        Select Case sBorders(1)
                            Case StringTable.GetString(51056), StringTable.GetString(51068)
                                format.SecondValueH = 0
                            Case StringTable.GetString(51084), StringTable.GetString(51100), StringTable.GetString(51116)
                                format.SecondValueH = 3
                            Case Else
                                If (bHasTop) Then
                                    format.SecondValueH = 1
                                Else
                                    format.SecondValueH = 2
                                End If
                        End Select
                        format.SecondFlags = format.SecondFlags Or 128
                    End If
                End If

            Case StringTable.GetString(51136)
                ' The last two characters are dropped before parsing. For a seven-character value,
                ' only its first five are tested with IsNumeric. A non-numeric rest leaves
                ' FirstValueC and bit 1 untouched.
                Dim sSize As String = Value.Substring(0, Value.Length - 2)
                If IsNumeric(sSize) Then
                    format.FirstValueC = CSng(Val(sSize))
                    format.FirstFlags = format.FirstFlags Or 1
                End If
            Case StringTable.GetString(51158)
                ' Two string-table words map straight to False and True. Otherwise a number above
                ' 400 gives True: 700 gives True, while 400 gives False. Non-numeric text leaves
                ' FirstValueA as it was, but bit 2 is still set.
                Select Case Value
                    Case StringTable.GetString(51184)
                        format.FirstValueA = False
                    Case StringTable.GetString(51200)
                        format.FirstValueA = True
                    Case Else
                        If IsNumeric(Value) Then
                            If (Val(Value) > 400) Then
                                format.FirstValueA = True
                            Else
                                format.FirstValueA = False
                            End If
                        End If
                End Select
                format.FirstFlags = format.FirstFlags Or 2
            Case StringTable.GetString(51212)
                ' Only the four listed words change FirstValueB. Any other value keeps its old
                ' value, yet bit 4 is still set.
                Select Case Value
                    Case StringTable.GetString(51236), StringTable.GetString(51252)
                        format.FirstValueB = False
                    Case StringTable.GetString(51270), StringTable.GetString(51286)
                        format.FirstValueB = True
                End Select
                format.FirstFlags = format.FirstFlags Or 4
            Case StringTable.GetString(51304)
                ' Keeps the text before the first separator. If the separator is at index 5, the
                ' first five characters are kept. With no separator (-1), or one at index 0, the
                ' whole value is used.
                Dim i As Integer = Value.IndexOf(StringTable.GetString(51330))
                If i > 0 Then
                    format.FirstValueD = Value.Substring(0, i)
                Else
                    format.FirstValueD = Value
                End If
                format.FirstFlags = format.FirstFlags Or 8

            Case StringTable.GetString(51336)
                ' Only one word gives True, and every other value, including an empty one, gives
                ' False. Bit 16 is always set.
                Select Case Value
                    Case StringTable.GetString(51370)
                        format.FirstValueE = True
                    Case Else
                        format.FirstValueE = False
                End Select
                format.FirstFlags = format.FirstFlags Or 16
        End Select
    End Sub

#Region "Data binding"
    ''' <summary>
    ''' Rebinds with the first-row-header update on and 1 as the first column.
    ''' </summary>
    Private Sub RebindGrid()
        RebindCurrencyManager(True, 1)
    End Sub

    ''' <summary>
    ''' Rebuilds the binding from the current _dataSource and _dataMember. Any old manager's pending
    ''' edit is cancelled first, and the old handlers are removed before new ones are added. This
    ''' keeps handlers from piling up across repeated calls.
    ''' </summary>
    Private Sub RebindCurrencyManager(ByVal updateFirstRowHeader As Boolean, ByVal firstCol As Integer)
        If Not Me._currencyManager Is Nothing Then
            ' Cancelling here drops an unfinished edit on the old manager rather than carrying it
            ' over to the new binding.
            Me._currencyManager.CancelCurrentEdit()
            RemoveHandler Me._currencyManager.ItemChanged, AddressOf CurrencyManager_ItemChanged
            RemoveHandler Me._currencyManager.MetaDataChanged, AddressOf MetaData_Changed
            RemoveHandler Me._currencyManager.PositionChanged, AddressOf CurrencyManager_PositionChanged
        End If

        ' With no data source, the grid is left with no currency manager, but the binding flags
        ' and grid helper below still run.
        If Me._dataSource Is Nothing Then
            Me._currencyManager = Nothing
        Else
            Try
                ' BindingContext returns a BindingManagerBase. The DirectCast works only for a
                ' list-style source, and any failure here, including a bad data member, is caught
                ' below.
                Me._currencyManager = DirectCast(Me.BindingContext(Me._dataSource, Me._dataMember), CurrencyManager)
                AddHandler Me._currencyManager.ItemChanged, AddressOf CurrencyManager_ItemChanged
                AddHandler Me._currencyManager.MetaDataChanged, AddressOf MetaData_Changed
                AddHandler Me._currencyManager.PositionChanged, AddressOf CurrencyManager_PositionChanged
            Catch exception1 As Exception
                ' After a failed lookup the manager is Nothing, so no handlers are attached and
                ' the grid carries on unbound.
                Me._currencyManager = Nothing
            End Try
        End If

        ' Runs after every path above, whether the manager is new, cleared or failed, so these two
        ' calls must cope with a Nothing manager.
        UpdateBindingFlags()
        BindGridHelper(updateFirstRowHeader, firstCol)
    End Sub
#End Region
#End Region
End Class
End Namespace
