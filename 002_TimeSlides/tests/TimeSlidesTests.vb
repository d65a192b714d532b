Imports System.IO
Imports System.IO.Compression
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint
Imports Xunit

Public Class TimeSlidesTests
    ' A .pptx with the given number of slides, as the PowerPoint stand-in counts them.
    Private Shared Function Deck(ByVal slides As Integer) As String
        Dim name As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & ".pptx")
        Using zip As ZipArchive = ZipFile.Open(name, ZipArchiveMode.Create)
            For i As Integer = 1 To slides
                zip.CreateEntry("ppt/slides/slide" & i & ".xml")
            Next
        End Using
        Return name
    End Function

    ' Drives the show as a person does: moves on while a slide show runs, then closes the
    ' presentation's window.
    Private Shared Function Presenter(ByVal deckName As String) As Timer
        Dim clock As New Timer With {.Interval = 100}
        AddHandler clock.Tick,
            Sub()
                Dim forms As Form() = Application.OpenForms.Cast(Of Form)().ToArray()
                Dim show As PowerPoint.SlideShowWindow = forms.OfType(Of PowerPoint.SlideShowWindow)().FirstOrDefault()
                If show IsNot Nothing Then
                    show.View.Next()
                Else
                    Array.ForEach(forms.Where(Function(f) f.Text = Path.GetFileName(deckName)).ToArray(), Sub(f) f.Close())
                End If
            End Sub
        clock.Start()
        Return clock
    End Function

    <Fact>
    Public Sub TimesEachSlideUntilThePresentationCloses()
        Dim name As String = Deck(3)
        Using Presenter(name)
            ' A three-slide deck must yield entries 0 to 3, and entry 3 must be a whole number
            ' with no decimal part.
            Assert.Matches("^0- [\d.]+; 1- [\d.]+; 2- [\d.]+; 3- \d+; $", New PPTTimer().TimeSlides(name))
        End Using
    End Sub

    <Fact>
    Public Sub AFileThatCannotBeOpenedIsReported()
        Assert.Equal("File not found or access denied", New PPTTimer().TimeSlides(Path.Combine(Path.GetTempPath(), "missing.pptx")))
    End Sub

    <Fact>
    Public Sub MainFormListsAndWritesEverySlideOfEachRehearsal()
        Dim name As String = Deck(4)
        Dim slidesFile As String = Path.Combine(Path.GetDirectoryName(GetType(MainForm).Assembly.Location), "slides.txt")
        ' Deleting slides.txt first keeps an older file from passing the check below.
        File.Delete(slidesFile)
        Using form As New MainForm, clock As Timer = Presenter(name)
            form.Show()
            ' A second rehearsal in the same window lists its own slides only.
            For run As Integer = 1 To 2
                form.StartRehersal(name)
                Dim listed As String() = CType(form.Controls("ListBox1"), ListBox).Items.Cast(Of String)().ToArray()
                Assert.Collection(listed,
                    Sub(entry) Assert.Matches("^1 - [\d.]+$", entry),
                    Sub(entry) Assert.Matches("^2 - [\d.]+$", entry),
                    Sub(entry) Assert.Matches("^3 - [\d.]+$", entry),
                    Sub(entry) Assert.Matches("^4 - \d+$", entry))
                ' After the second run the file must still equal the four listed lines, which
                ' shows each rehearsal rewrites slides.txt rather than appending to it.
                Assert.Equal(listed, File.ReadAllLines(slidesFile))
            Next
        End Using
    End Sub
End Class
