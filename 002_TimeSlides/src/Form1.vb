' Opens a PowerPoint presentation through COM automation, runs it as a rehearsal slide show and
' records how long each slide stays on screen. StartRehersal opens the file, and RunSlideShow
' processes window messages until no slide show window remains, while the event handlers run.
' SlideShowBegin resets the clock. Each SlideShowNextSlide appends the time for the slide just
' left to SlidesResults. PresentationClose appends the last slide, copies the text to SlideTimers
' and raises SlideShowEnded. CLOSE_APP then saves, closes and releases the presentation and the
' application.
Imports System.Runtime.InteropServices.Marshal

Imports System.IO
Imports System.Reflection
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint
Imports Microsoft.Office.Core
Imports System.Drawing.Printing

Public Class Form1
    Dim counter As Integer
    Const ppViewerSlideShowManualAdvance As Integer = 1
    Const ppViewerSlideShowUseSlideTimings As Integer = 2
    Private WithEvents ppApplication As PowerPoint.Application
    Private WithEvents ppPresentation As PowerPoint.Presentation
    Private RunningHidden As Boolean = False
    ''' <summary>
    ''' Accumulates entries shaped "index- seconds; "; the shown code never clears it, so a second
    ''' run appends to the first.
    ''' </summary>
    Public SlidesResults As String = ""
    Public SlideTimers As String
    Private oSettings As Microsoft.Office.Interop.PowerPoint.SlideShowSettings
    Public Event SlideShowEnded()
    Private oSlideShowWindows As Microsoft.Office.Interop.PowerPoint.SlideShowWindows


    ''' <summary>
    ''' Moment the current slide appeared; reset at show start and at every transition, so each
    ''' entry measures one slide only.
    ''' </summary>
    Private SlideStartTime As Date


    Public Sub StartRehersal(ByVal filename As String)

        Try
            ppApplication = New PowerPoint.Application

            ' Opens writable, not untitled and with a window, so the later Save calls write back
            ' to the same file.
            ppApplication.Presentations.Open(filename, MsoTriState.msoFalse, MsoTriState.msoFalse, MsoTriState.msoTrue)
            ppPresentation = ppApplication.ActivePresentation
            RunSlideShow()
        Catch ex As Exception
            ' Any failure is reported with this text, and the end event is still raised, so a
            ' caller waiting on SlideShowEnded always gets a result.
            SlideTimers = "File not found or access denied"
            RaiseEvent SlideShowEnded()


        End Try
    End Sub

    Private Sub RunSlideShow()
        oSettings = ppPresentation.SlideShowSettings
        oSettings.StartingSlide = 1
        oSettings.EndingSlide = ppPresentation.Slides.Count
        ' Rehearsal mode has PowerPoint record new timings while the show runs.
        oSettings.AdvanceMode = PowerPoint.PpSlideShowAdvanceMode.ppSlideShowRehearseNewTimings
        oSettings.Run()
        Dim oSlideShowWindows As PowerPoint.SlideShowWindows = ppApplication.SlideShowWindows

        ' Errors in the wait loop and the releases below are ignored rather than thrown.
        On Error Resume Next
        ' Blocks here until the last slide show window closes; DoEvents keeps the form's message
        ' queue moving meanwhile.
        Do While oSlideShowWindows.Count >= 1
            Application.DoEvents()
        Loop
        NAR(oSlideShowWindows)
        NAR(oSettings)

        ppApplication.WindowState = PowerPoint.PpWindowState.ppWindowMinimized
    End Sub

    Private Sub NAR(ByVal o As Object)
        Try
            System.Runtime.InteropServices.Marshal.ReleaseComObject(o)
        Catch
        Finally
            o = Nothing
        End Try
    End Sub
    Private Delegate Sub DoStuffDelegate()
    Private Sub ShowBegins() Handles ppApplication.SlideShowBegin
        counter = 0
        SlideStartTime = Now
    End Sub

    ''' <summary>
    ''' Bound to the presentation's close, not to the slide show's end, so the last slide's time
    ''' runs until the file closes.
    ''' </summary>
    Private Sub ShowEnds() Handles ppApplication.PresentationClose
        Dim ts As TimeSpan = DateTime.Now.Subtract(SlideStartTime)
        Dim CSec As Integer = CInt(ts.TotalSeconds)
        ' The last slide shown gets its time here, in whole seconds, up to the presentation's close.
        SlidesResults = SlidesResults & counter.ToString & "- " & Convert.ToString(CSec) & "; "

        SlideTimers = SlidesResults
        Try
            ppPresentation.Save()
        Catch ex As Exception

        End Try

        RaiseEvent SlideShowEnded()

    End Sub

    ''' <summary>
    ''' Meant for after SlideShowEnded; save failures are ignored so the close and release steps
    ''' still run.
    ''' </summary>
    Public Sub CLOSE_APP()
        Try
            ppPresentation.Save()
        Catch ex As Exception

        End Try
        ppPresentation.Close()
        System.Runtime.InteropServices.Marshal.ReleaseComObject(ppPresentation)
        ppPresentation = Nothing
        GC.Collect()

        Try
            ppApplication.ShowWindowsInTaskbar = MsoTriState.msoFalse
            ppApplication.Visible = MsoTriState.msoFalse
            ppApplication.Quit()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(ppApplication)
        Catch ex As Exception

        End Try


        GC.Collect()
    End Sub

    Private Sub writefile()
        Dim fname As String
        fname = Path.GetDirectoryName(Assembly.GetExecutingAssembly.GetName.CodeBase)

        If fname.ToLower.StartsWith("file:") Then
            fname = fname.Remove(0, 6)

        End If

        SlideTimers = SlidesResults


    End Sub

    Private Sub NextSlide() Handles ppApplication.SlideShowNextSlide
        Dim previousSlide As Integer
        Dim ts As TimeSpan = DateTime.Now.Subtract(SlideStartTime)
        Dim CSec As Decimal = CDec(ts.TotalSeconds)
        ' The view already shows the new slide, so subtracting one names the slide just left, e.g.
        ' moving to slide 3 logs "2- 12.5; " and sets counter to 3.
        previousSlide = ppPresentation.SlideShowWindow.View.Slide.SlideIndex - 1
        counter = previousSlide + 1

        SlidesResults = SlidesResults & previousSlide.ToString & "- " & Convert.ToString(CSec) & "; "

        SlideStartTime = Now
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
