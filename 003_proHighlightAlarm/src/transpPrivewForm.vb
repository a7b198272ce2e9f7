' This form lets the user drag a rectangle over a loaded image, crops that area into a preview,
' and saves the preview as a JPEG. The crop rectangle lives in the shared crop fields. MouseDown
' sets its origin, MouseMove sets its size and draws it, and MouseUp cuts the crop and writes the
' four values to an ini file and to the XML settings file. The trackbar zooms the last crop in the
' preview. In the "Production" run mode, Load reads the rectangle back from the ini file, recrops
' the newest bitmap, saves it at three times size and ends the application.
Imports System.IO
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Public Class transpPrivewForm
    Dim bm_dest As Bitmap
    Dim bm_source As Bitmap
    ''' <summary>
    ''' i is added to the destination size in the zoom draw; at 0 the source fills the destination
    ''' exactly. strlRunMode picks between interactive use and the automatic production pass in
    ''' Load.
    ''' </summary>
    Dim i As Short = 0,
        strlRunMode As String = "ConfigMode"
    ''' <summary>
    ''' The crop rectangle is measured in crobPictureBox pixels, not source-image pixels. These
    ''' defaults hold until a mouse drag or the ini file replaces them.
    ''' </summary>
    Dim cropX As Integer = 208, cropY As Integer = 195, cropWidth As Integer = 192, cropHeight As Integer = 20
    ''' <summary>
    ''' cropBitmap holds the most recent crop and is the source each zoom level is rebuilt from.
    ''' </summary>
    Dim cropBitmap As Bitmap
    ''' <summary>
    ''' cropPen is rebuilt from cropPenColor and cropPenSize on each MouseDown and in PrepareImage,
    ''' always with a DashDotDot style.
    ''' </summary>
    Public cropPen As Pen
    Public cropPenSize As Integer = 1
    Public cropDashStyle As DashStyle = DashStyle.Solid
    Public cropPenColor As Color = Color.Yellow

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.PreviewPictureBox.Image = Nothing
    End Sub

    ''' <summary>
    ''' The zoom is rebuilt from cropBitmap at each trackbar change, so zoom steps do not compound.
    ''' For example, a 192x20 crop at value 3 gives a 576x60 preview. A value of 0, or no crop yet,
    ''' makes the Bitmap constructor throw; the empty Catch swallows it and the preview stays as it
    ''' was.
    ''' </summary>
    Private Sub resizingTrackBar_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles resizingTrackBar.ValueChanged
        Dim lScaleValue As Integer

        Try
            lScaleValue = resizingTrackBar.Value

            bm_source = New Bitmap(cropBitmap)
            Dim bm_old As Bitmap = bm_dest

            bm_dest = New Bitmap(bm_source.Width * lScaleValue, bm_source.Height * lScaleValue)

            Dim gr_dest As Graphics = Graphics.FromImage(bm_dest)

            gr_dest.DrawImage(bm_source, 0, 0, bm_dest.Width + i, bm_dest.Height + i)
            gr_dest.Dispose()
            bm_source.Dispose()
            ' The new bitmap is shown before the old one is disposed, so the PictureBox never
            ' holds a disposed image.
            Me.PreviewPictureBox.Image = bm_dest
            If bm_old IsNot Nothing Then bm_old.Dispose()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' A left-button press starts a new crop at the mouse position. txtCX and txtCY are set here
    ''' because MouseUp later writes the ini and XML values from these text boxes, not from the
    ''' fields.
    ''' </summary>
    Private Sub crobPictureBox_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles crobPictureBox.MouseDown
        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                cropX = e.X
                cropY = e.Y
                cropPen = New Pen(cropPenColor, cropPenSize)
                cropPen.DashStyle = DashStyle.DashDotDot
                Me.Cursor = Cursors.Cross
                Me.txtStartPosition.Text = cropX & " " & cropY

                Me.txtCX.Text = cropX
                Me.txtCY.Text = cropY
            End If
            Me.crobPictureBox.Refresh()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' While the left button is held, the rectangle is redrawn from the fixed origin to the current
    ''' mouse position.
    ''' </summary>
    Private Sub crobPictureBox_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles crobPictureBox.MouseMove
        Try
            If Me.crobPictureBox.Image Is Nothing Then
                Exit Sub
            End If
            If e.Button = Windows.Forms.MouseButtons.Left Then
                ' Refresh repaints the image and wipes the previous rectangle. Graphics from
                ' CreateGraphics is not kept by the control, so the outline lasts only until the
                ' next repaint.
                Me.crobPictureBox.Refresh()
                cropWidth = e.X - cropX
                cropHeight = e.Y - cropY
                Using gr As Graphics = Me.crobPictureBox.CreateGraphics()
                    gr.DrawRectangle(cropPen, cropX, cropY, cropWidth, cropHeight)
                End Using
                Me.txtSize.Text = cropWidth & " " & cropHeight

                Me.txtCW.Text = cropWidth
                Me.txtCH.Text = cropHeight
            End If
        Catch ex As Exception
            If Err.Number = 5 Then
                Exit Sub
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Releasing the mouse turns the dragged rectangle into the crop, shows it in the preview and
    ''' saves the rectangle to the ini file.
    ''' </summary>
    Private Sub crobPictureBox_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles crobPictureBox.MouseUp
        Try
            Me.Cursor = Cursors.Default
            Try
                ' A drag leftwards or upwards, with no width or height, makes no crop and changes
                ' neither the ini nor the XML settings.
                If cropWidth < 1 OrElse cropHeight < 1 Then Exit Sub
                Dim sourceRec As New Rectangle(cropX, cropY, cropWidth, cropHeight)
                ' The image is first resampled to the control's size so that mouse coordinates
                ' index straight into it. For example, an 800x600 image shown in a 400x300 box
                ' maps cx=208 onto image column 416.
                Dim sourceBitmap As Bitmap = New Bitmap(Me.crobPictureBox.Image, Me.crobPictureBox.Width, Me.crobPictureBox.Height)
                cropBitmap = New Bitmap(cropWidth, cropHeight)
                Dim g As Graphics = Graphics.FromImage(cropBitmap)
                g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                g.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
                g.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
                ' This copies the sourceRec region of the resized image to the origin of
                ' cropBitmap, one to one, because the destination is exactly cropWidth x
                ' cropHeight.
                g.DrawImage(sourceBitmap, 0, 0, sourceRec, GraphicsUnit.Pixel)
                g.Dispose()
                sourceBitmap.Dispose()
                Me.PreviewPictureBox.Image = cropBitmap


                ' StreamWriter with only a path overwrites the file. The four lines must stay in
                ' the order cx, cy, cw, ch, because PrepareImage and IniReader read them by
                ' position, not by key.
                Using writer As New StreamWriter("C:\ProgramData\MyInf\system.ini")
                    writer.Write("")
                    writer.WriteLine("cx=" & Me.txtCX.Text)
                    writer.WriteLine("cy=" & Me.txtCY.Text)
                    writer.WriteLine("cw=" & Me.txtCW.Text)
                    writer.WriteLine("ch=" & Me.txtCH.Text)
                End Using
                MsgBox("Config File Generated.", , "")
            Catch ex As Exception
                MsgBox("Config File not Generated: " & ex.Message, , "")
            End Try
        Catch ex As Exception

        End Try
        ' This runs after both Try blocks, so it is reached after a caught error. It is not
        ' reached when the size check exits the Sub early.
        Dim m_Setting As New Config
        ' GetType on persistent needs the Config constructor to have set persistent to a
        ' non-Nothing value. Otherwise the NullReferenceException here leaves this handler
        ' uncaught.
        Using settingsReader = New StreamReader("C:\ProgramData\Infinite\Settings.xml")
            m_Setting.persistent = New System.Xml.Serialization.XmlSerializer(m_Setting.persistent.GetType).Deserialize(settingsReader)
        End Using
        ' The Auto flags are all set True together with the four values taken from the crop text
        ' boxes.
        m_Setting.persistent.AutoForceWidth = True
        m_Setting.persistent.AutoForceHeight = True
        m_Setting.persistent.AutoTopMargin = True
        m_Setting.persistent.AutoLeftMargin = True
        m_Setting.persistent.ForceWidth = Me.txtCW.Text
        m_Setting.persistent.ForceHeight = Me.txtCH.Text
        m_Setting.persistent.TopMargin = Me.txtCY.Text
        m_Setting.persistent.LeftMargin = Me.txtCX.Text
        Dim serializer = New System.Xml.Serialization.XmlSerializer(m_Setting.persistent.GetType)
        Dim settingsWriter = New System.IO.StreamWriter("C:\ProgramData\Infinite\Settings.xml")
        serializer.Serialize(settingsWriter, m_Setting.persistent)
        settingsWriter.Close()
    End Sub

    ''' <summary>
    ''' PrepareImage repeats the MouseDown, MouseMove and MouseUp steps without a mouse, using the
    ''' rectangle stored in the ini file. It does not write the ini or XML files back, so a
    ''' production run leaves the settings unchanged.
    ''' </summary>
    Private Sub PrepareImage()
        Dim lstCoordinate As New List(Of String)
        Using reader As New StreamReader("C:\ProgramData\MyInf\system.ini")
            Dim line As String
            line = reader.ReadLine
            Do Until line Is Nothing
                lstCoordinate.Add(line)
                line = reader.ReadLine()
            Loop
        End Using
        ' Each line is taken by position, its key prefix is stripped, and the rest is converted to
        ' Integer by implicit conversion. A file with fewer than four lines, or a non-numeric
        ' value, throws here outside any Try, and the exception reaches Load.
        cropX = lstCoordinate(0).Replace("cx=", "").Trim()
        cropY = lstCoordinate(1).Replace("cy=", "").Trim()
        cropWidth = lstCoordinate(2).Replace("cw=", "").Trim()
        cropHeight = lstCoordinate(3).Replace("ch=", "").Trim()


        Try
            cropPen = New Pen(cropPenColor, cropPenSize)
            cropPen.DashStyle = DashStyle.DashDotDot
            Me.Cursor = Cursors.Cross
            Me.txtStartPosition.Text = cropX & " " & cropY
            Me.crobPictureBox.Refresh()
        Catch ex As Exception
        End Try

        Try
            ' Exit Sub here leaves the whole method, so with no image loaded no crop is made and
            ' the preview keeps what Load put there.
            If Me.crobPictureBox.Image Is Nothing Then
                Exit Sub
            End If
            Me.crobPictureBox.Refresh()
            Me.crobPictureBox.CreateGraphics().DrawRectangle(cropPen, cropX, cropY, cropWidth, cropHeight)
            Me.txtSize.Text = cropWidth & " " & cropHeight
        Catch ex As Exception
            If Err.Number = 5 Then
                Exit Sub
            End If
        End Try

        Try
            Me.Cursor = Cursors.Default
            Try
                ' Only the width is checked here. A zero or negative height makes the Bitmap
                ' constructor throw, the empty Catch swallows it, and the preview stays as loaded.
                If cropWidth < 1 Then Exit Sub
                Dim sourceRec As New Rectangle(cropX, cropY, cropWidth, cropHeight)
                Dim sourceBitmap As Bitmap = New Bitmap(Me.crobPictureBox.Image, Me.crobPictureBox.Width, Me.crobPictureBox.Height)
                cropBitmap = New Bitmap(cropWidth, cropHeight)
                Dim g As Graphics = Graphics.FromImage(cropBitmap)
                g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                g.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
                g.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
                g.DrawImage(sourceBitmap, 0, 0, sourceRec, GraphicsUnit.Pixel)
                Me.PreviewPictureBox.Image = cropBitmap
            Catch ex As Exception
            End Try
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The bitmaps in the raw-alarm folder are listed and the last one is loaded. In production
    ''' mode the rest of the run follows automatically.
    ''' </summary>
    Private Sub transpPrivewForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim m_Setting As New Config
        m_Setting.UserSettingsFolder = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\Infinite\"

        Using settingsReader = New StreamReader("C:\ProgramData\Infinite\Settings.xml")
            Dim serializer = New System.Xml.Serialization.XmlSerializer(m_Setting.persistent.GetType)
            m_Setting.persistent = serializer.Deserialize(settingsReader)
        End Using

        Dim folder As DirectoryInfo = New DirectoryInfo("C:\Infinite\RawAlarm\")
        For Each bmpFile As FileInfo In folder.GetFiles("*.bmp")
            Me.lstFile.Items.Add(bmpFile.Name)
        Next
        Dim strFileName As String
        ' This takes the last file in GetFiles order. With no bitmap in the folder both boxes
        ' stay empty.
        If Me.lstFile.Items.Count > 0 Then
            strFileName = Me.lstFile.Items(Me.lstFile.Items.Count - 1).ToString
            Dim strFileFullPath As String = "C:\Infinite\RawAlarm\" & strFileName
            ' Each box gets its own Image object from a separate FromFile call, so clearing or
            ' resizing one leaves the other intact.
            Me.PreviewPictureBox.Image = Image.FromFile(strFileFullPath)
            Me.crobPictureBox.Image = Image.FromFile(strFileFullPath)
        End If
        ' FinalSave uses the preview, which PrepareImage has replaced with the crop when it
        ' succeeds. End then stops the application without showing the form.
        If strlRunMode = "Production" Then
            PrepareImage()
            FinalSave()
            End
        End If
    End Sub

    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' The preview is saved at cropWidth x cropHeight, so a zoomed preview is scaled back to crop
    ''' size. For example, a 576x60 preview from a 192x20 crop is saved as 192x20.
    ''' </summary>
    Private Sub cropSaveBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cropSaveBtn.Click
        Dim myDialog As New SaveFileDialog
        Dim strFilePath As String

        myDialog.Filter = "JPEG files (*.jpg)|*.jpg|All files (*.*)|*.*"
        myDialog.FilterIndex = 1
        myDialog.RestoreDirectory = True

        If myDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            strFilePath = myDialog.FileName
            Try
                Dim img As Image = Me.PreviewPictureBox.Image
                SavePhoto(img, strFilePath, cropWidth, cropHeight)
            Catch ex As Exception
                MsgBox("Error on Saving: " & ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' After cropBitmap is cleared, a trackbar change throws inside its Try and is swallowed until
    ''' a new crop is made.
    ''' </summary>
    Private Sub cropCancelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cropCancelBtn1.Click
        Me.PreviewPictureBox.Image = Nothing
        cropBitmap = Nothing
        crobPictureBox.Image = Nothing
    End Sub

    ''' <summary>
    ''' Stretches the whole of src into a w x h bitmap and writes it as a JPEG at quality 60.
    ''' Returns True once it is written; a failure is thrown to the caller.
    ''' </summary>
    Public Function SavePhoto(ByVal src As Image, ByVal dest As String, ByVal w As Integer, ByVal h As Integer) As Boolean
        Try

            Using bmPhoto As New Bitmap(w, h)
                ' The destination rectangle fills the whole w x h bitmap. The full source is drawn
                ' into it, so the aspect ratio is not kept.
                Dim rec As New Rectangle(0, 0, w, bmPhoto.Height)
                Using grPhoto As Graphics = Graphics.FromImage(bmPhoto)
                    grPhoto.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
                    grPhoto.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
                    grPhoto.InterpolationMode = Drawing2D.InterpolationMode.High
                    grPhoto.DrawImage(src, rec, 0, 0, src.Width, src.Height, GraphicsUnit.Pixel)
                End Using

                Dim jpgEncoder As System.Drawing.Imaging.ImageCodecInfo = Nothing
                Dim myEncoder As System.Drawing.Imaging.Encoder
                Dim idx As Integer = 0

                Dim imageEnc As ImageCodecInfo() = ImageCodecInfo.GetImageEncoders()

                For idx = 0 To imageEnc.Length - 1
                    ' The encoder is matched by its FormatDescription. If none matches, Save receives
                    ' Nothing and throws.
                    If imageEnc(idx).FormatDescription.Equals("JPEG") Then
                        jpgEncoder = imageEnc(idx)
                        Exit For
                    End If
                Next idx

                myEncoder = System.Drawing.Imaging.Encoder.Quality
                Dim myEncoderParameters As New EncoderParameters(1)
                ' The L suffix makes 60 a Long, which picks the Int64 overload that the Quality
                ' parameter expects.
                Dim myEncoderParameter As New EncoderParameter(myEncoder, 60L)
                myEncoderParameters.Param(0) = myEncoderParameter

                bmPhoto.Save(dest, jpgEncoder, myEncoderParameters)

            End Using
            Return True

        Catch ex As Exception
            ' Throw with no operand rethrows the caught exception with its original stack.
            Throw
        End Try
    End Function

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.crobPictureBox.Enabled = True
    End Sub


    ''' <summary>
    ''' The chosen image goes into both boxes, replacing any earlier one, but the crop fields and
    ''' cropBitmap keep their old values until the next drag.
    ''' </summary>
    Private Sub Button1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Create an instance of the OpenFileDialog object.
        ' This object's FileName property will hold our file path.
        Dim OpenFile As New OpenFileDialog

        ' Set our filter to show JPG, GIF and BMP files.
        OpenFile.Filter = "JPEG Files (*.jpg)|*.jpg|GIF Files " & _
                          "(*.gif)|*.gif|Bitmap Files (*.bmp)" & _
                          "|*.bmp"

        ' Declare a dialog result. This will be used to determine
        ' what to do when the dialog is shown.
        Dim dr As New DialogResult

        ' Show the dialog.
        dr = OpenFile.ShowDialog

        ' Unless the user cancelled, load the chosen image
        ' into both picture boxes.
        If dr <> Windows.Forms.DialogResult.Cancel Then
            If OpenFile.FileName IsNot Nothing Then
                Me.PreviewPictureBox.Image = Image.FromFile(OpenFile.FileName)
                Me.crobPictureBox.Image = Image.FromFile(OpenFile.FileName)
            End If
        End If
    End Sub

    Private Sub Button2_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        FinalSave()
    End Sub

    ''' <summary>
    ''' FinalSave writes the preview at three times the crop size, whatever the zoom. For example, a
    ''' 192x20 crop becomes 576x60. The file name carries a timestamp to the second. Errors are
    ''' swallowed, so the production pass still reaches End.
    ''' </summary>
    Private Sub FinalSave()
        Try

            Dim img As Image = Me.PreviewPictureBox.Image
            Dim fileName As String = "C:\Infinite\Alarm\Alarm_" & DateTime.Now().ToString("yyyy-MM-dd_HH-mm-ss") & ".jpg"
            SavePhoto(img, fileName, cropWidth * 3, cropHeight * 3)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' IniReader parses the ini file the same way as PrepareImage but only updates the crop fields;
    ''' it does not draw, crop or save.
    ''' </summary>
    Private Sub IniReader()
        Dim lstCoordinate As New List(Of String)
        Using reader As New StreamReader("C:\ProgramData\MyInf\system.ini")
            Dim line As String
            line = reader.ReadLine
            Do Until line Is Nothing
                lstCoordinate.Add(line)

                line = reader.ReadLine()

            Loop
        End Using

        cropX = lstCoordinate(0).Replace("cx=", "").Trim()
        cropY = lstCoordinate(1).Replace("cy=", "").Trim()
        cropWidth = lstCoordinate(2).Replace("cw=", "").Trim()
        cropHeight = lstCoordinate(3).Replace("ch=", "").Trim()
    End Sub

    Private Sub btnGeneral_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGeneral.Click
    End Sub

End Class
