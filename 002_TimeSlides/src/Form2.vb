''' <summary>
''' Reads the presentation path from the first command-line argument, times its slides with
''' PPTTimer, puts the result or an error message on the clipboard, then closes.
''' </summary>
Public Class Form2
    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim mname As String = Nothing
        Try

            mname = Environment.GetCommandLineArgs(1)
        Catch ex As Exception

            Clipboard.SetDataObject("Error: " & ex.Message, True)
            Me.Close()
            Exit Sub
        End Try
        Dim mtimer As New PPTTimer
        Dim ret As String = mtimer.TimeSlides(mname)

        Clipboard.SetDataObject(ret, True)
        Me.Close()
    End Sub
End Class
