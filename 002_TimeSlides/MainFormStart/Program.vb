' Starts MainForm, the TimeSlides window that rehearses every slide of a presentation by hand.
Module Program
    <STAThread>
    Sub Main()
        Application.Run(New MainForm)
    End Sub
End Module
