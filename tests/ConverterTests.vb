' Tests drive the converter in-process: Convert fills MainModule's fields, calls cmdStart and
' hands back a fresh temp folder whose output files the asserts read. RunSmallest makes one
' Smallest conversion at 800 x 800 that several tests share. Other tests make their own run with
' changed options, caps or stub settings. TearDown clears those settings and calls Quit, so no
' open presentation or build number carries into the next test. One test instead starts the built
' program under mono to check how Sub Main reads its arguments.
Imports Microsoft.Office.Interop

<TestFixture>
Public Class ConverterTests
    ''' <summary>
    ''' Three folders up from the test output directory, then data/sample.pptx.
    ''' </summary>
    Private Shared ReadOnly Sample As String = Path.Combine(TestContext.CurrentContext.TestDirectory, "..", "..", "..", "data", "sample.pptx")
    ''' <summary>
    ''' Written once by RunSmallest and only read afterwards; a test that changed files here would
    ''' disturb the others that read it.
    ''' </summary>
    Private smallest As String

    ' Fills MainModule's fields as Sub Main does and runs the converter as the window's timer does.
    Private Shared Function Convert(ByVal options As String, ByVal width As Short, ByVal height As Short) As String
        ' A new random folder per call keeps the files of one run apart from another's; the
        ' folders are left behind.
        Dim folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
        ' The trailing backslash is joined to file names; the stub's LocalPath turns it into the
        ' platform separator.
        MainModule.savepath = folder & "\"
        MainModule.filename = Path.GetFullPath(Sample)
        MainModule.pptStr = options
        MainModule.maxWidth = width
        MainModule.maxHeight = height
        ' The asserts read the files as soon as this returns, so cmdStart must finish the whole
        ' conversion before it returns.
        MainModule._converter.cmdStart()
        Return folder
    End Function

    Private Shared Function ImageSize(ByVal file As String) As Size
        ' Disposing the bitmap releases the file once its size is read.
        Using image As New Bitmap(file)
            Return image.Size
        End Using
    End Function

    <OneTimeSetUp>
    Public Sub RunSmallest()
        smallest = Convert("x y Smallest", 800, 800)
    End Sub

    <TearDown>
    Public Sub ResetPowerPoint()
        Environment.SetEnvironmentVariable("POWERPOINT_VERSION", Nothing)
        Environment.SetEnvironmentVariable("POWERPOINT_BUILD", Nothing)
        ' Every Application shares one list of open presentations, so Quit on a new one empties
        ' it; otherwise a presentation opened by a test would still count as open in the next and
        ' give status -3.
        Call New PowerPoint.Application().Quit()
    End Sub

    <Test>
    Public Sub MainReadsFiveQuotedArgumentsAndLeavesWhenOneIsMissing()
        Dim folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
        Dim exe = GetType(SlideExporter).Assembly.Location
        Dim start = Function(arguments As String)
                        ' A run that does not end within 60 seconds fails the test.
                        Using run = Process.Start(New ProcessStartInfo("mono", """" & exe & """ " & arguments) With {.UseShellExecute = False})
                            Assert.That(run.WaitForExit(60000), [Is].True)
                        End Using
                        Return Directory.GetFiles(folder).Length
                    End Function
        ' Four arguments: the program leaves without writing anything, so the folder stays empty.
        Assert.That(start($"""{folder}"" ""{Path.GetFullPath(Sample)}"" ""x y Quality"" ""400"""), [Is].EqualTo(0))
        ' The fifth argument is the height cap; with 400 wide and 900 high the width cap governs.
        start($"""{folder}"" ""{Path.GetFullPath(Sample)}"" ""x y Quality"" ""400"" ""900""")
        Assert.That(ImageSize(Path.Combine(folder, "SLIDE1.png")), [Is].EqualTo(New Size(400, 300)))
        ' The first line of the index is the slide count padded with spaces.
        Assert.That(File.ReadAllLines(Path.Combine(folder, "imagedat.tmp"))(0), [Is].EqualTo(" 4 "))
    End Sub

    <Test>
    Public Sub TitleIndexHasCountThenOneLineASlide()
        ' After the count comes a letter, a three-digit number and the title for each slide; the
        ' number matches the title's length, for example "Intro" is 5 letters and gives 005.
        Assert.That(File.ReadAllLines(Path.Combine(smallest, "imagedat.tmp")),
            [Is].EqualTo({" 4 ", "T 005 Intro", "F 006 Agenda", "T 006 Slide3", "T 006 Slide4"}))
    End Sub

    <Test>
    Public Sub NotesAreTaggedWithTheirSlideNumber()
        Assert.That(File.ReadAllText(Path.Combine(smallest, "notesdat.tmp")),
            [Is].EqualTo("[1]Say hello" & vbCr & "[1]Then start" & vbCrLf & "[2]Keep it short" & vbCrLf))
        ' A tag goes at the start and after each CRLF, but not after a lone CR, as "c" shows.
        Assert.That(MainModule._converter.parseNotes("a" & vbCrLf & "b" & vbCr & "c", 2), [Is].EqualTo("[2]a" & vbCrLf & "[2]b" & vbCr & "c"))
    End Sub

    <Test>
    Public Sub SlideTextIsUtf8WithoutMarkAndOnlyForSlidesWithText()
        Dim bytes = File.ReadAllBytes(Path.Combine(smallest, "slide2.txt"))
        ' Comparing bytes makes a byte order mark fail the test; the text begins with a "UTF-8"
        ' line.
        Assert.That(bytes, [Is].EqualTo(New Text.UTF8Encoding(False).GetBytes("UTF-8" & vbCrLf & "Agenda" & vbCrLf & "First point" & vbCrLf & "Second point" & vbCrLf)))
        Assert.That(File.ReadAllText(Path.Combine(smallest, "slide3.txt")), [Is].EqualTo("UTF-8" & vbCrLf & "Loose text" & vbCrLf))
        ' Slide 4 has no text, so it gets no file.
        Assert.That(File.Exists(Path.Combine(smallest, "slide4.txt")), [Is].False)
    End Sub

    <Test>
    Public Sub SmallestGivesJpgOnlyAndQualityAddsPngAndBackgrounds()
        ' Four slides and four SLIDE files: Smallest writes one JPG per slide.
        Assert.That(Directory.GetFiles(smallest, "SLIDE*"), Has.Length.EqualTo(4))
        ' The 800 x 800 caps leave a 4:3 slide at 800 x 600.
        Assert.That(ImageSize(Path.Combine(smallest, "SLIDE4.jpg")), [Is].EqualTo(New Size(800, 600)))
        Dim quality = Convert("x y Quality", 800, 800)
        For Each name In {"SLIDE2.jpg", "SLIDE2.png", "SLIDEBG2.PNG", "SLIDEBG2.JPG"}
            Assert.That(ImageSize(Path.Combine(quality, name)), [Is].EqualTo(New Size(800, 600)), name)
        Next
        ' The background images lose the shapes' text, so they differ from the full slide.
        Assert.That(File.ReadAllBytes(Path.Combine(quality, "SLIDEBG2.PNG")), [Is].Not.EqualTo(File.ReadAllBytes(Path.Combine(quality, "SLIDE2.png"))))
    End Sub

    ' Build 6211 lowers the caps and the upscale limit; builds below 6211 start at scale 4, which
    ' the height cap cuts to 3.2, so the width grows in step.
    <TestCase("6211", 3000, 3000, 936, 702)>
    <TestCase("6000", 960, 720, 3072, 2304)>
    Public Sub ExportSizeFollowsCapsAndScale(ByVal build As String, ByVal width As Short, ByVal height As Short, ByVal expectedWidth As Integer, ByVal expectedHeight As Integer)
        ' Read by the stub's Application.Build; TearDown clears it again.
        Environment.SetEnvironmentVariable("POWERPOINT_BUILD", build)
        Dim folder = Convert("x y Smallest", width, height)
        Assert.That(ImageSize(Path.Combine(folder, "SLIDE1.jpg")), [Is].EqualTo(New Size(expectedWidth, expectedHeight)))
    End Sub

    <Test>
    Public Sub CancelButtonWritesCanceledAndStopsBeforeTheNextSlide()
        Dim folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
        MainModule.savepath = folder & "\"
        ' The converter's state is set by hand instead of through cmdStart, so that
        ' SaveSlideImages can be called on its own after the cancel.
        Dim converter = MainModule._converter
        converter.cancelProcess = False
        converter.PowerPointApp = New PowerPoint.Application
        converter.PowerPointApp.Presentations.Open(Path.GetFullPath(Sample))
        converter.m_count = 4
        converter.outfilename = folder & "\imagedat.tmp"
        converter.notesOutFilename = folder & "\notesdat.tmp"
        converter.imagesIndex = 1
        ' Not disposed: the program never disposes its window, which closes itself again on dispose.
        Dim form As New Form1
        form.Show()
        ' The click must write canceled.tmp at once, before any slide is saved.
        form.cancelBtn.PerformClick()
        form.Hide()
        Assert.That(File.Exists(Path.Combine(folder, "canceled.tmp")), [Is].True)
        converter.SaveSlideImages(12)
        ' After the cancel no slide image is written, and continueProcess ends False.
        Assert.That(File.Exists(Path.Combine(folder, "SLIDE1.jpg")), [Is].False)
        Assert.That(converter.continueProcess, [Is].False)
    End Sub

    <Test>
    Public Sub StatusCodeForOpenPresentationAndOldVersion()
        ' The presentation is already open when the conversion starts, so the index holds only
        ' status -3.
        Call New PowerPoint.Application().Presentations.Open(Path.GetFullPath(Sample))
        Assert.That(File.ReadAllLines(Path.Combine(Convert("x y Smallest", 800, 800), "imagedat.tmp")), [Is].EqualTo({"-3 "}))
        ' Called directly to close that presentation before the version cases; TearDown would only
        ' run at the end.
        ResetPowerPoint()
        For Each version In {"7.0", "abc"}
            Environment.SetEnvironmentVariable("POWERPOINT_VERSION", version)
            ' A version below the supported range and one that is not a number both give status
            ' -2.
            Assert.That(File.ReadAllLines(Path.Combine(Convert("x y Smallest", 800, 800), "imagedat.tmp")), [Is].EqualTo({"-2 "}), version)
        Next
    End Sub

    ' A version text with a tail is cut back to its number: "11.0a" is 11, whose scale is 2.
    <Test>
    Public Sub VersionTextIsTrimmedToItsNumber()
        Environment.SetEnvironmentVariable("POWERPOINT_VERSION", "11.0a")
        Assert.That(ImageSize(Path.Combine(Convert("x y Smallest", 800, 800), "SLIDE1.jpg")), [Is].EqualTo(New Size(1600, 1200)))
    End Sub

    ' Version 8 works on a temp.ppt copy and, below 9, exports JPG only whatever the quality.
    <Test>
    Public Sub OldVersionConvertsACopyInTempPpt()
        Environment.SetEnvironmentVariable("POWERPOINT_VERSION", "8.0")
        Dim folder = Convert("x y Quality", 800, 800)
        ' The stub's SaveCopyAs copies the file byte for byte, so temp.ppt equals the sample.
        Assert.That(File.ReadAllBytes(Path.Combine(folder, "temp.ppt")), [Is].EqualTo(File.ReadAllBytes(Sample)))
        Assert.That(Directory.GetFiles(folder, "SLIDE*"), Has.Length.EqualTo(4))
        ' The count line plus one line for each of the four slides.
        Assert.That(File.ReadAllLines(Path.Combine(folder, "imagedat.tmp")), Has.Length.EqualTo(5))
    End Sub
End Class
