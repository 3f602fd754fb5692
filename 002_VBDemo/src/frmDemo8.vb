' Runs a grid in virtual mode, where cell text comes from a handler rather than the grid.
' GetCellText supplies each value the grid draws, and SetCellText stores edits. Both work on one
' string array that is filled with random numbers at load.
Imports SelraVex

Public Class frmDemo8

    ''' <summary>
    ''' Bounds 10000 and 6 give indices 0 to 10000 and 0 to 6, matching Rows = 10001 and Cols = 7;
    ''' index 0 in either dimension is left unused because it belongs to the header row and column.
    ''' </summary>
    Dim marrCellText(10000, 6) As String

    Private Sub mnuQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuQuit.Click

        Me.Close()

    End Sub

    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click

        MsgBox("本例程演示如何使用虚表功能。", MsgBoxStyle.Exclamation, "演示")

    End Sub

    Private Sub frmDemo8_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim i As Integer, j As Integer

        'Create some random data to fill empty table.
        For i = 1 To 10000
            For j = 1 To 6
                ' CLng rounds Rnd times 10000 to a whole number from 0 to 10000, and the array
                ' keeps its string form.
                marrCellText(i, j) = CLng(Rnd * 10000)
            Next j
        Next i

        With Grid1
            .AutoRedraw = False
            .Rows = 10001
            .Cols = 7
            .AutoScale = True
            .DisplayRowNumber = True
            .BoldFixedCell = False
            .BorderStyle = BorderStyleEnum.Fixed3D
            .FixedRowColStyle = FixedRowColStyleEnum.Light3D
            .BackColorFixed = Color.FromArgb(240, 240, 240)
            .BackColorBkg = Color.FromArgb(240, 240, 240)
            .BackColorSel = Color.FromArgb(160, 160, 160)
            .SelectionBorderColor = Color.FromArgb(33, 115, 70)
            .DefaultRowHeight = 21
            .DefaultFont = New Font("Tahoma", 8!)

            For j = 1 To 6
                .Column(j).Width = 90
            Next j

            .AutoRedraw = True
            .Refresh
        End With

    End Sub

    Private Sub Grid1_GetCellText(ByVal Sender As System.Object, ByVal e As SelraVex.Grid.GetCellTextEventArgs) Handles Grid1.GetCellText

        If e.Row = 0 And e.Col > 0 Then
            'Give letters to the column headings.
            e.Text = Chr(64 + e.Col)
            e.Changed = True
        ElseIf e.Row > 0 AndAlso e.Col > 0 Then
            e.Text = marrCellText(e.Row, e.Col)
            e.Changed = True
        End If

    End Sub

    Private Sub Grid1_SetCellText(ByVal Sender As System.Object, ByVal e As SelraVex.Grid.SetCellTextEventArgs) Handles Grid1.SetCellText

        If e.Row > 0 AndAlso e.Col > 0 Then
            marrCellText(e.Row, e.Col) = e.Text
            ' The edit is kept in the same array that GetCellText reads back, and Cancel is set on
            ' the event.
            e.Cancel = True
        End If
    
    End Sub

End Class
