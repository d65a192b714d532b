' Times how long each slide of a chosen PowerPoint file stays on screen during a rehearsal slide
' show, then writes the results to slides.txt beside the executable. StartRehersal opens the file,
' and RunSlideShow starts the show and polls with DoEvents so that PowerPoint's events reach the
' handlers. ShowBegins resets the shared counter, array and clock. NextSlide stores one "counter -
' seconds" entry per advance and restarts the clock. ShowEnds stores the final entry, then on the
' form's thread writes the file and saves, closes and quits PowerPoint.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Threading

Public Class MainForm
    Private WithEvents ppApplication As PowerPoint.Application
    Private WithEvents ppPresentation As PowerPoint.Presentation
    Private Delegate Sub DoStuffDelegate()
    Dim counter As Integer
    Dim RunningHidden As Boolean = False
    ''' <summary>
    ''' Holds one "counter - seconds" string per entry; the last element is always the empty slot
    ''' the next event fills, so its length is one more than the entries stored.
    ''' </summary>
    Private slides(0) As String
    Private Const ppViewerSlideShowManualAdvance As Integer = 1
    Private Const ppViewerSlideShowUseSlideTimings As Integer = 2

    Private oSettings As PowerPoint.SlideShowSettings
    Private SlideStartTime As DateTime


    Public Sub StartRehersal(ByVal filename As String)
        ppApplication = New PowerPoint.Application
        ' Opens read-write with a window and Untitled off, so the later Save writes back to
        ' filename.
        ppApplication.Presentations.Open(filename, MsoTriState.msoFalse, MsoTriState.msoFalse, MsoTriState.msoTrue)

        ppPresentation = ppApplication.ActivePresentation
        RunSlideShow()
    End Sub

    Private Sub RunSlideShow()
        'Start new rehearsal of slides.
        oSettings = ppPresentation.SlideShowSettings
        oSettings.StartingSlide = 1
        oSettings.EndingSlide = ppPresentation.Slides.Count
        ' Rehearse mode lets the presenter advance the slides, and each advance raises
        ' SlideShowNextSlide.
        oSettings.AdvanceMode = PowerPoint.PpSlideShowAdvanceMode.ppSlideShowRehearseNewTimings
        oSettings.Run()

        'Loop until slideshow window closes. 
        'Allow other events to run in main thread during loop
        Dim wins As PowerPoint.SlideShowWindows = ppApplication.SlideShowWindows

        On Error Resume Next
        ' Keeps pumping messages so PowerPoint's slide show events reach the handlers; an error ends
        ' the polling, as once ShowEnds has quit PowerPoint the window count can't be read.
        While (wins.Count >= 1)
            If Err.Number <> 0 Then Exit While
            System.Windows.Forms.Application.DoEvents()
        End While

        'Done with reference
        NAR(wins)
        NAR(oSettings)
    End Sub

    Private Sub Button1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        ListBox1.Items.Clear()

        OpenFileDialog1.Filter = "Powerpoint file (*.pptx;*.ppt)|*.pptx;*.ppt"
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            StartRehersal(OpenFileDialog1.FileName)
        End If

    End Sub

    Private Sub NAR(ByVal o As Object)
        'Try and force the release of the COM object with .NET code
        Try
            Marshal.ReleaseComObject(o)
        Catch
        Finally
            o = Nothing
        End Try
    End Sub

    Private Sub ShowBegins() Handles ppApplication.SlideShowBegin
        'Do any show initialization here.
        'Initialize counters.
        counter = 0
        ' Leaves one empty slot, which NextSlide fills before growing the array.
        ReDim slides(0)
        SlideStartTime = Now
    End Sub

    Private Sub ShowEnds() Handles ppApplication.SlideShowEnd
        'Do any presentation clean up here.
        Dim t As Integer = CInt(DateTime.Now.Subtract(SlideStartTime).TotalSeconds)
        ' The closing entry uses whole seconds rounded by CInt, while NextSlide keeps fractional
        ' seconds as a Decimal.
        slides(slides.Length - 1) = counter.ToString & " - " & Convert.ToString(t)
        ' Invoke runs each call on the form's thread and waits for it, so the file is written
        ' before PowerPoint is closed.
        Me.Invoke(New DoStuffDelegate(AddressOf writefile))
        Me.Invoke(New DoStuffDelegate(AddressOf CLOSE_APP))

    End Sub

    Public Sub CLOSE_APP()

        'Try to save file

        Try
            ppPresentation.Save()
        Catch e As Exception
            Dim finished As Boolean = False
            While finished = False
                Try

                    ' Keeps asking until a save succeeds or the user clicks Cancel; a failed retry
                    ' throws, the empty Catch swallows it, and the prompt shows again.
                    If MsgBox("Can not save the file. Please close other instances of this document and click OK to try again", vbOKCancel + vbCritical) = MsgBoxResult.Ok Then
                        ppPresentation.Save()

                        finished = True
                    Else
                        finished = True
                    End If
                Catch

                End Try

            End While


        End Try

        'Routine to clean up the PowerPoint application.
        ppPresentation.Close()
        Marshal.ReleaseComObject(ppPresentation)
        ppPresentation = Nothing
        GC.Collect()

        Try
            ppApplication.ShowWindowsInTaskbar = MsoTriState.msoFalse
            ppApplication.Visible = MsoTriState.msoFalse
            ppApplication.Quit()

            Marshal.ReleaseComObject(ppApplication)
        Catch ee As Exception
            'don't care
        End Try
        System.GC.Collect()

        ' Only when RunningHidden is set does the end of the show also close the form and exit the
        ' program.
        If RunningHidden Then
            Close()
            System.Windows.Forms.Application.[Exit]()
        End If

    End Sub

    Private Sub writefile()
        Dim folder As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)

        Dim s As New StringBuilder

        ListBox1.Items.Clear()
        Dim i As Integer
        ' Starts at 1, so entry 0 is never written. Example: two advances and then the end give
        ' slides(0) "0 - 3.2", slides(1) "1 - 5.7" and slides(2) "2 - 4", and only the last two
        ' become lines.
        For i = 1 To slides.Length - 1

            s.Append(slides(i))
            s.AppendLine()

            If RunningHidden = False Then
                ListBox1.Items.Add(slides(i))
            End If
        Next
        'Write file

        Try
            ' False overwrites any earlier slides.txt instead of appending to it.
            Using sw As New System.IO.StreamWriter(folder & "\" & "slides.txt", False)
                sw.Write(s.ToString)
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub NextSlide() Handles ppApplication.SlideShowNextSlide
        Dim ts As Decimal = CDec(DateTime.Now.Subtract(SlideStartTime).TotalSeconds)


        slides(slides.Length - 1) = counter.ToString & " - " & Convert.ToString(ts)
        ' Grows the array by one and keeps the stored entries, so the new last element is free for
        ' the next event.
        ReDim Preserve slides(slides.Length)
        SlideStartTime = Now
        counter += 1


    End Sub
End Class
