' Starts MainForm, the TimeSlides window that rehearses slides 1 to 3 of a presentation by hand.
Module Program
    <STAThread>
    Sub Main()
        Application.Run(New MainForm)
    End Sub
End Module
