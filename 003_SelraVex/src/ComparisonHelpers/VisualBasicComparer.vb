' Orders two values for an IComparer-based sort, reading them as text, dates or doubles depending
' on the mode given at construction; Option Compare Text makes string comparisons ignore case.
Option Compare Text

Namespace ComparisonHelpers

    Friend Class VisualBasicComparer
        Implements IComparer

        ''' <summary>
        ''' Mode: 0 compares as strings, 1 as dates, 2 as doubles.
        ''' </summary>
        Dim sortType As Integer

        Public Sub New(ByVal order As Integer)
            MyBase.New
            Me.sortType = order
        End Sub

        Public Function Compare(ByVal x As Object,
        ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare

            ' A mode outside 0 to 2 matches no case, so the function ends without Return and
            ' yields 0.
            Select Case Me.sortType
                Case 0
                    Dim val1 As String = CStr(x)
                    Dim val2 As String = CStr(y)

                    ' Equal strings, such as "abc" and "ABC", return -1 rather than 0.
                    If val1 > val2 Then
                        Return 1
                    Else
                        Return -1
                    End If

                Case 1
                    Dim val1 As Date = CDate(x)
                    Dim val2 As Date = CDate(y)

                    If val1 > val2 Then
                        Return 1
                    Else
                        Return -1
                    End If

                Case 2
                    Dim val1 As Double = CDbl(x)
                    Dim val2 As Double = CDbl(y)

                    If val1 > val2 Then
                        Return 1
                    Else
                        Return -1
                    End If
            End Select

        End Function
    End Class
End Namespace
