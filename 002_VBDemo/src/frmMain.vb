''' <summary>
''' Main window of the demo program. Each menu item handler builds a fresh instance of one demo
''' form, shows it modally, and disposes it once the user closes it, so only one demo is open at a
''' time and no form state carries over between openings. Quit closes this window, and the Closed
''' handler then ends the whole process.
''' </summary>
Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private Sub mnuQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuQuit.Click
        ' Closing raises the Closed event, which is handled below by ending the process, so Quit
        ' never returns to the menu.
        Me.Close()
    End Sub

    Private Sub mnuDemo1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDemo1.Click
        Dim F As New frmDemo1
        ' ShowDialog blocks here until the demo form closes, and the main window stays disabled in
        ' the meantime.
        F.ShowDialog()
        ' A form shown with ShowDialog is hidden, not disposed, when it closes, so it is disposed
        ' here to free its window handle and controls.
        F.Dispose()
    End Sub

    Private Sub mnuDemo2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDemo2.Click
        Dim F As New frmDemo2
        F.ShowDialog()
        F.Dispose()
    End Sub

    Private Sub mnuDemo3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDemo3.Click
        Dim F As New frmDemo3
        F.ShowDialog()
        F.Dispose()
    End Sub

    Private Sub mnuDemo4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDemo4.Click
        Dim F As New frmDemo4
        F.ShowDialog()
        F.Dispose()
    End Sub

    Private Sub mnuDemo5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDemo5.Click
        Dim F As New frmDemo5
        F.ShowDialog()
        F.Dispose()
    End Sub

    Private Sub mnuDemo6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDemo6.Click
        Dim F As New frmDemo6
        F.ShowDialog()
        F.Dispose()
    End Sub

    Private Sub mnuDemo7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDemo7.Click
        Dim F As New frmDemo7
        F.ShowDialog()
        F.Dispose()
    End Sub

    Private Sub mnuDemo8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDemo8.Click
        Dim F As New frmDemo8
        F.ShowDialog()
        F.Dispose()
    End Sub

    ''' <summary>
    ''' Despite its name, this handler is bound to mnuDemo9 by its Handles clause and opens the
    ''' ninth demo the same way as the others.
    ''' </summary>
    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDemo9.Click
        Dim F As New frmDemo9
        F.ShowDialog()
        F.Dispose()
    End Sub

    Private Sub mnuDemo10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDemo10.Click
        Dim F As New frmDemo10
        F.ShowDialog()
        F.Dispose()
    End Sub

    Private Sub mnuDemo11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDemo11.Click
        Dim F As New frmDemo11
        F.ShowDialog()
        F.Dispose()
    End Sub

    Private Sub mnuDemo12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDemo12.Click
        Dim F As New frmDemo12
        F.ShowDialog()
        F.Dispose()
    End Sub

    Private Sub mnuDemo13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDemo13.Click
        Dim F As New frmDemo13
        F.ShowDialog()
        F.Dispose()
    End Sub

    Private Sub mnuDemo14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDemo14.Click
        Dim F As New frmDemo14
        F.ShowDialog()
        F.Dispose()
    End Sub

    Private Sub mnuDemo15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDemo15.Click
        Dim F As New frmDemo15
        F.ShowDialog()
        F.Dispose()
    End Sub

    Private Sub mnuDemo16_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDemo16.Click
        Dim F As New frmDemo16
        F.ShowDialog()
        F.Dispose()
    End Sub

    Private Sub frmMain_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        Try
            ' Exit code 0 ends the process at once, including any other threads still running; any
            ' exception thrown by the call is caught and ignored.
            System.Environment.Exit(0)
        Catch ex As Exception
        End Try
    End Sub
End Class
