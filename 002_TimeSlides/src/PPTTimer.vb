Imports Microsoft.Office.Interop


Public Class PPTTimer
    Private WithEvents frm As Form1
    Private working As Boolean
    Function TimeSlides(ByVal Filename As String) As String

        ' Each call makes a new form, and WithEvents moves the SlideShowEnded handler onto it.
        frm = New Form1
        ' Set before starting, so a SlideShowEnded raised during StartRehersal is not overwritten
        ' and the wait loop cannot hang.
        working = True
        frm.StartRehersal(Filename)
        ' Pumps messages every half second until the SlideShowEnded handler clears working.
        While working
            Threading.Thread.Sleep(500)
            System.Windows.Forms.Application.DoEvents()
        End While
        ' Read only after SlideShowEnded has fired.
        Return frm.SlideTimers

    End Function
    Private Sub PresentationEnded() Handles frm.SlideShowEnded
        working = False
    End Sub

End Class
