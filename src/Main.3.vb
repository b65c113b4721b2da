Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Nothing sets e.Cancel, so closing can never be vetoed here. The tray icon must be hidden
    ''' before End. End stops the process at once without running Dispose, FormClosed handlers or
    ''' pending Finally blocks, so a NotifyIcon still visible at that point stays in the tray until
    ''' the mouse passes over it.
    ''' </summary>
    Private Sub Main_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' If backgroundworker is busy, Cancel Running ticks
        Call Close_Worker()

        ' If SerialPort is Open. Close it
        If SerialPort1.IsOpen() Then SerialPort1.Close()

        ' To Avoid the Notificon Icon to leave bloodly Incons in the system Trey
        NotifyIcon1.Visible = False

        ' yes it's ugly but need to kill the app instantly...
        End

    End Sub

End Class
