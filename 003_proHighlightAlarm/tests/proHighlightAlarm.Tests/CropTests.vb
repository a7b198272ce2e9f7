Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports TestKit
Imports Xunit

' The form's tests share one UI thread's dialogs and drive C:: one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' transpPrivewForm's jobs through its own handlers, on drive C: (the stand-in puts C:\ under
''' $CDRIVE_ROOT): two screenshots in C:\Infinite\RawAlarm, the shipped Settings.xml in
''' C:\ProgramData\Infinite. Each screenshot is red on its left half and blue on its right.
''' </summary>
Public Class CropTests
    Implements IDisposable

    ''' <summary>
    ''' Each test expects this file to be absent until a crop writes it.
    ''' </summary>
    Const Ini As String = "C:\ProgramData\MyInf\system.ini"
    Const Settings As String = "C:\ProgramData\Infinite\Settings.xml"
    ReadOnly form As transpPrivewForm
    ''' <summary>
    ''' A fresh temp folder holds the files the faked file dialogs pick; the constructor empties and
    ''' recreates it.
    ''' </summary>
    ReadOnly Picked As String = Path.Combine(Path.GetTempPath(), "proHighlightAlarm.Tests")

    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test starts with exactly two
    ''' screenshots, the shipped settings, no ini file and a visible form.
    ''' </summary>
    Public Sub New()
        For Each f In Directory.GetFiles("C:\Infinite\RawAlarm\", "*.bmp")
            File.Delete(f)
        Next
        Screenshot(640, 480).Save("C:\Infinite\RawAlarm\hmi_1.bmp", ImageFormat.Bmp)
        Screenshot(800, 600).Save("C:\Infinite\RawAlarm\hmi_2.bmp", ImageFormat.Bmp)
        ' Copies the Settings.xml shipped beside the test binaries over the working copy, undoing
        ' any earlier test's edits.
        File.WriteAllText(Settings, File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Settings.xml")))
        File.Delete(Ini)
        If Directory.Exists(Picked) Then Directory.Delete(Picked, True)
        Directory.CreateDirectory(Picked)
        form = New transpPrivewForm()
        form.Show()
        ' Waits up to 5000 ms for the form to become visible before any handler is driven.
        Pump.Until(Function() form.Visible, 5000)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
    End Sub

    <Fact>
    Public Sub Start_ListsTheRawAlarmBmps_AndShowsTheLastInBothBoxes()
        ' Sorting happens only in the assertion, so Last() is the form's own last entry, which
        ' both boxes are expected to show.
        Dim names = form.lstFile.Items.Cast(Of String)().ToList()
        Assert.Equal({"hmi_1.bmp", "hmi_2.bmp"}, names.OrderBy(Function(n) n))
        Using last = Image.FromFile("C:\Infinite\RawAlarm\" & names.Last())
            Assert.Equal(last.Size, form.crobPictureBox.Image.Size)
            Assert.Equal(last.Size, form.PreviewPictureBox.Image.Size)
        End Using
    End Sub

    <Fact>
    Public Sub Start_WithNoBmpInTheFolder_OpensWithEmptyBoxes()
        For Each f In Directory.GetFiles("C:\Infinite\RawAlarm\", "*.bmp")
            File.Delete(f)
        Next
        Using empty As New transpPrivewForm()
            empty.Show()
            Assert.True(Pump.Until(Function() empty.Visible, 5000))
            Assert.Empty(empty.lstFile.Items)
            Assert.Null(empty.crobPictureBox.Image)
        End Using
    End Sub

    <Fact>
    Public Sub Crop_ShowsIt_WritesTheIni_AndTheMarginsIntoSettings()
        File.WriteAllText(Settings, File.ReadAllText(Settings).Replace("<IOPort>COM5</IOPort>", "<IOPort>/dev/ttyUSB1</IOPort>"))
        ' Dragging from (20,30) to (120,70) selects a box 100 wide (120−20) and 40 high (70−30).
        Assert.Equal({"Config File Generated."}, Drag(20, 30, 120, 70))
        Assert.Equal(New Size(100, 40), form.PreviewPictureBox.Image.Size)
        ' Preview pixel (50,20) comes from screenshot pixel (70,50), which lies in the red left
        ' half of either screenshot.
        Assert.Equal(Color.Red.ToArgb(), CType(form.PreviewPictureBox.Image, Bitmap).GetPixel(50, 20).ToArgb())
        Assert.Equal({"cx=20", "cy=30", "cw=100", "ch=40"}, File.ReadAllLines(Ini))
        Dim p = Saved()
        ' Expected values are width 100, height 40, TopMargin 30 from y1 and LeftMargin 20 from
        ' x1.
        Assert.Equal({100, 40, 30, 20}, {p.ForceWidth, p.ForceHeight, p.TopMargin, p.LeftMargin})
        Assert.Equal({115200, "/dev/ttyUSB1", True}, {p.BaudRate, p.IOPort, p.AutoShiftX})
    End Sub

    <Fact>
    Public Sub Crop_LeftwardsOrUpwardsChangesNothing()
        Dim before = File.ReadAllText(Settings)
        ' x2 is less than x1 here, and on the next line y2 is less than y1; neither drag may
        ' produce a message or a file.
        Assert.Empty(Drag(200, 100, 150, 140))
        Assert.Empty(Drag(200, 100, 260, 80))
        Assert.False(File.Exists(Ini))
        Assert.Equal(before, File.ReadAllText(Settings))
    End Sub

    <Fact>
    Public Sub Crop_IniNotWritable_SaysSo()
        Dim iniPath = Environment.GetEnvironmentVariable("CDRIVE_ROOT") & "/ProgramData/MyInf/system.ini"
        ' A directory at the ini path makes the write fail; the Finally removes it so that the
        ' next constructor's File.Delete(Ini) does not fail.
        Directory.CreateDirectory(iniPath)
        Try
            Dim shown = Drag(20, 30, 120, 70)
            Assert.Single(shown)
            Assert.StartsWith("Config File not Generated: ", shown(0))
        Finally
            Directory.Delete(iniPath)
        End Try
    End Sub

    <Fact>
    Public Sub TrackBar_ShowsTheCropNTimesLarger()
        Drag(20, 30, 120, 70)
        ' Setting Value raises the trackbar's change handler; 3 times the 100 by 40 crop gives 300
        ' by 120.
        form.resizingTrackBar.Value = 3
        Assert.Equal(New Size(300, 120), form.PreviewPictureBox.Image.Size)
    End Sub

    <Fact>
    Public Sub O_LoadsTheChosenImageIntoBothBoxes()
        Dim jpg = Path.Combine(Picked, "open.jpg")
        Screenshot(320, 200).Save(jpg, ImageFormat.Jpeg)
        Dialogs.Expect(Dialogs.File(jpg, 1))
        Handler("Button1_Click_1")
        Assert.Equal(New Size(320, 200), form.crobPictureBox.Image.Size)
        Assert.Equal(New Size(320, 200), form.PreviewPictureBox.Image.Size)
    End Sub

    <Fact>
    Public Sub S_SavesThePreviewAsAJpegOfTheCropSize_AndCreateStillSavesItAfter()
        Dim jpg = Path.Combine(Picked, "save.jpg")
        Drag(20, 30, 120, 70)
        form.resizingTrackBar.Value = 2
        Dialogs.Expect(Dialogs.File(jpg, 1))
        Handler("cropSaveBtn_Click")
        ' Even with the preview at twice the crop size (200 by 80), the saved JPEG is forced to
        ' the 100 by 40 crop size.
        Assert.True(form.SavePhoto(form.PreviewPictureBox.Image, jpg, 100, 40))
        Using img = Image.FromFile(jpg)
            Assert.Equal(ImageFormat.Jpeg, img.RawFormat)
            Assert.Equal(New Size(100, 40), img.Size)
        End Using
        ' S leaves the preview whole, so Create can still draw from it.
        Dim before = Directory.GetFiles("C:\Infinite\Alarm\", "Alarm_*.jpg")
        ' Create is expected to produce 300 by 120, three times the crop, even though the trackbar
        ' is at 2.
        Handler("Button2_Click_1")
        ' Except(before).Single() isolates the one file this call added, so alarms already in the
        ' folder do not interfere.
        Dim made = Directory.GetFiles("C:\Infinite\Alarm\", "Alarm_*.jpg").Except(before).Single()
        Using img = Image.FromFile(made)
            Assert.Equal(New Size(300, 120), img.Size)
        End Using
        File.Delete(made)
    End Sub

    <Fact>
    Public Sub C_EmptiesBothBoxes_SoSSaysItCannotSave()
        Handler("cropCancelBtn_Click")
        Assert.Null(form.crobPictureBox.Image)
        Assert.Null(form.PreviewPictureBox.Image)
        Dim jpg = Path.Combine(Picked, "nothing.jpg")
        Dialogs.Expect(Dialogs.File(jpg, 1))
        Handler("cropSaveBtn_Click")
        ' With both boxes empty, the save handler is expected to report an error and write
        ' nothing.
        Assert.StartsWith("Error on Saving: ", Dialogs.Shown.Last())
        Assert.False(File.Exists(jpg))
    End Sub

    <Fact>
    Public Sub Create_SavesThePreviewThreeTimesLargerIntoTheAlarmFolder()
        Dim before = Directory.GetFiles("C:\Infinite\Alarm\", "Alarm_*.jpg")
        Drag(20, 30, 120, 70)
        Handler("Button2_Click_1")
        Dim made = Directory.GetFiles("C:\Infinite\Alarm\", "Alarm_*.jpg").Except(before).Single()
        Assert.Matches("Alarm_\d{4}-\d\d-\d\d_\d\d-\d\d-\d\d\.jpg$", made)
        Using img = Image.FromFile(made)
            Assert.Equal(New Size(300, 120), img.Size)
            Dim px = CType(img, Bitmap).GetPixel(150, 60)
            ' JPEG compression shifts colours, so the pixel at (150,60), from crop point (50,20),
            ' is checked for being mostly red, not for an exact value.
            Assert.True(px.R > 200 AndAlso px.B < 60, px.ToString())
        End Using
        File.Delete(made)
    End Sub

    ''' <summary>Presses the left button at (x1, y1) on the left picture, drags to (x2, y2) and lets go; returns the messages shown.</summary>
    Function Drag(x1 As Integer, y1 As Integer, x2 As Integer, y2 As Integer) As List(Of String)
        Dialogs.Expect()
        ' The move carries zero clicks with the left button still held, so it reaches the handler
        ' as a drag between the press and the release.
        Handler("crobPictureBox_MouseDown", New MouseEventArgs(MouseButtons.Left, 1, x1, y1, 0))
        Handler("crobPictureBox_MouseMove", New MouseEventArgs(MouseButtons.Left, 0, x2, y2, 0))
        Handler("crobPictureBox_MouseUp", New MouseEventArgs(MouseButtons.Left, 1, x2, y2, 0))
        Return Dialogs.Shown.ToList()
    End Function

    Sub Handler(name As String, Optional e As EventArgs = Nothing)
        ' Calls the form's private handler by reflection with the form as sender; a wrong name
        ' makes GetMethod return Nothing and the Invoke call fail.
        GetType(transpPrivewForm).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {form, If(e, EventArgs.Empty)})
    End Sub

    ''' <summary>
    ''' Reads back what the form wrote to Settings.xml, so it must run after the handler has
    ''' finished.
    ''' </summary>
    Shared Function Saved() As Persistent
        Using r As New StreamReader(Settings)
            Return New Xml.Serialization.XmlSerializer(GetType(Persistent)).Deserialize(r)
        End Using
    End Function

    Shared Function Screenshot(w As Integer, h As Integer) As Bitmap
        Dim bmp As New Bitmap(w, h)
        Using g = Graphics.FromImage(bmp)
            g.FillRectangle(Brushes.Red, 0, 0, w \ 2, h)
            ' The blue half starts at w\2 and takes w − w\2 pixels, so an odd width such as 5
            ' gives red 2 pixels and blue 3.
            g.FillRectangle(Brushes.Blue, w \ 2, 0, w - w \ 2, h)
        End Using
        Return bmp
    End Function
End Class
