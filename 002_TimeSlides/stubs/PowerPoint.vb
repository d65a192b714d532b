' A stand-in for PowerPoint, which can't be had here: its automation objects need PowerPoint itself
' and COM. It holds only the members that TimeSlides calls. A presentation opened with a window gets
' a small window titled with its file name; closing that window closes the presentation. The slide
' show runs in a window of its own: a click, Right, Space or Enter moves on, Esc ends the show.

Imports System.IO
Imports System.IO.Compression
Imports System.Text.RegularExpressions

Namespace Microsoft.Office.Core
    Public Enum MsoTriState
        msoTrue = -1
        msoFalse = 0
    End Enum
End Namespace

Namespace Microsoft.Office.Interop.PowerPoint
    Public Enum PpSlideShowAdvanceMode
        ppSlideShowRehearseNewTimings = 3
    End Enum

    Public Enum PpWindowState
        ppWindowMinimized = 2
    End Enum

    Public Class Application
        Public Event SlideShowBegin()
        Public Event SlideShowNextSlide()
        Public Event SlideShowEnd()
        Public Event PresentationClose()

        Public ReadOnly Property Presentations As New Presentations(Me)
        Public ReadOnly Property SlideShowWindows As New SlideShowWindows
        Public Property WindowState As PpWindowState
        Public Property Visible As Microsoft.Office.Core.MsoTriState
        Public Property ShowWindowsInTaskbar As Microsoft.Office.Core.MsoTriState

        ''' <summary>The presentation opened last of those still open.</summary>
        Public ReadOnly Property ActivePresentation As Presentation
            Get
                Return Presentations.LastOrDefault()
            End Get
        End Property

        Public Sub Quit()
            For Each window In SlideShowWindows.ToArray()
                window.Close()
            Next
            For Each presentation In Presentations.ToArray()
                presentation.Close()
            Next
        End Sub

        Friend Sub OnSlideShowBegin()
            Deliver(Sub() RaiseEvent SlideShowBegin())
        End Sub

        Friend Sub OnSlideShowNextSlide()
            Deliver(Sub() RaiseEvent SlideShowNextSlide())
        End Sub

        Friend Sub OnSlideShowEnd()
            Deliver(Sub() RaiseEvent SlideShowEnd())
        End Sub

        Friend Sub OnPresentationClose()
            Deliver(Sub() RaiseEvent PresentationClose())
        End Sub

        ' COM hands an exception thrown by an event handler back to PowerPoint, which ignores it.
        Private Shared Sub Deliver(ByVal raise As Action)
            Try
                raise()
            Catch ex As Exception
                Console.Error.WriteLine(ex.Message)
            End Try
        End Sub
    End Class

    Public Class Presentations
        Inherits List(Of Presentation)

        Private ReadOnly app As Application

        Friend Sub New(ByVal app As Application)
            Me.app = app
        End Sub

        Public Function Open(ByVal FileName As String, ByVal [ReadOnly] As Microsoft.Office.Core.MsoTriState,
                             ByVal Untitled As Microsoft.Office.Core.MsoTriState,
                             ByVal WithWindow As Microsoft.Office.Core.MsoTriState) As Presentation
            Dim presentation As New Presentation(app, FileName, WithWindow = Microsoft.Office.Core.MsoTriState.msoTrue)
            Add(presentation)
            Return presentation
        End Function
    End Class

    Public Class Presentation
        Friend ReadOnly App As Application
        Private ReadOnly fileName As String
        Private ReadOnly window As Form

        Friend Sub New(ByVal app As Application, ByVal fileName As String, ByVal withWindow As Boolean)
            Me.App = app
            Me.fileName = Path.GetFullPath(fileName)
            ' A .pptx is a zip with an entry ppt/slides/slideN.xml for each slide; a missing or
            ' unreadable file throws here.
            Using zip = ZipFile.OpenRead(Me.fileName)
                Slides = New Slides(zip.Entries.Where(Function(entry) Regex.IsMatch(entry.FullName, "^ppt/slides/slide\d+\.xml$")).Count())
            End Using
            SlideShowSettings = New SlideShowSettings(Me)
            If withWindow Then
                window = New Form With {.Text = Path.GetFileName(fileName), .Width = 400, .Height = 120}
                AddHandler window.FormClosed, Sub() Closed()
                window.Show()
            End If
        End Sub

        Public ReadOnly Property Slides As Slides
        Public ReadOnly Property SlideShowSettings As SlideShowSettings

        ''' <summary>The window of this presentation's running slide show, or Nothing.</summary>
        Public ReadOnly Property SlideShowWindow As SlideShowWindow
            Get
                Return App.SlideShowWindows.Find(Function(show) show.Presentation Is Me)
            End Get
        End Property

        ''' <summary>The stand-in keeps no timings in the file; it only marks it as written.</summary>
        Public Sub Save()
            File.SetLastWriteTime(fileName, DateTime.Now)
        End Sub

        Public Sub Close()
            If window Is Nothing OrElse window.IsDisposed Then Closed() Else window.Close()
        End Sub

        Private Sub Closed()
            If App.Presentations.Remove(Me) Then App.OnPresentationClose()
        End Sub
    End Class

    Public Class Slides
        Public ReadOnly Property Count As Integer

        Friend Sub New(ByVal count As Integer)
            Me.Count = count
        End Sub
    End Class

    Public Class Slide
        Public ReadOnly Property SlideIndex As Integer

        Friend Sub New(ByVal slideIndex As Integer)
            Me.SlideIndex = slideIndex
        End Sub
    End Class

    Public Class SlideShowSettings
        Private ReadOnly presentation As Presentation

        Friend Sub New(ByVal presentation As Presentation)
            Me.presentation = presentation
        End Sub

        Public Property StartingSlide As Integer
        Public Property EndingSlide As Integer
        Public Property AdvanceMode As PpSlideShowAdvanceMode

        ''' <summary>Opens the show's window and shows StartingSlide; as PowerPoint does, SlideShowNextSlide
        ''' follows SlideShowBegin for the first slide too.</summary>
        Public Function Run() As SlideShowWindow
            Dim window As New SlideShowWindow(presentation, Math.Min(EndingSlide, presentation.Slides.Count))
            presentation.App.SlideShowWindows.Add(window)
            window.Show()
            presentation.App.OnSlideShowBegin()
            window.View.ShowSlide(StartingSlide)
            Return window
        End Function
    End Class

    Public Class SlideShowWindows
        Inherits List(Of SlideShowWindow)
    End Class

    Public Class SlideShowWindow
        Inherits Form

        Friend ReadOnly Presentation As Presentation
        Public ReadOnly Property View As SlideShowView

        Friend Sub New(ByVal presentation As Presentation, ByVal lastSlide As Integer)
            Me.Presentation = presentation
            View = New SlideShowView(Me, lastSlide)
            Width = 640
            Height = 480
        End Sub

        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            MyBase.OnClick(e)
            View.Next()
        End Sub

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            Select Case e.KeyCode
                Case Keys.Right, Keys.Space, Keys.Enter
                    View.Next()
                Case Keys.Escape
                    View.Exit()
            End Select
        End Sub

        ' However the show's window closes, the show ends.
        Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
            MyBase.OnFormClosed(e)
            Presentation.App.SlideShowWindows.Remove(Me)
            Presentation.App.OnSlideShowEnd()
        End Sub
    End Class

    Public Class SlideShowView
        Private ReadOnly window As SlideShowWindow
        Private ReadOnly lastSlide As Integer

        Friend Sub New(ByVal window As SlideShowWindow, ByVal lastSlide As Integer)
            Me.window = window
            Me.lastSlide = lastSlide
        End Sub

        Public ReadOnly Property Slide As Slide

        ''' <summary>Moves on to the next slide, or ends the show after the last one.</summary>
        Public Sub [Next]()
            If Slide.SlideIndex >= lastSlide Then [Exit]() Else ShowSlide(Slide.SlideIndex + 1)
        End Sub

        Public Sub [Exit]()
            If Not window.IsDisposed Then window.Close()
        End Sub

        Friend Sub ShowSlide(ByVal index As Integer)
            _Slide = New Slide(index)
            window.Text = "Slide " & index
            window.Presentation.App.OnSlideShowNextSlide()
        End Sub
    End Class
End Namespace
