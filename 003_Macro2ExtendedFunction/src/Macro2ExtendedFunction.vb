Imports System.IO
Imports System.Drawing.Imaging
Imports System.Xml.Serialization
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

''' <summary>
''' Application main form
''' </summary>
Public Class Macro2ExtendedFunction


    ''' <summary>
    ''' Information to be saved for each macro project
    ''' </summary>
    ''' 
    Public Class MacroInfo
        Public MacroSource As String = ""
        Public Description As String = ""
        Public Publisher As String = ""
        Public Comment As String = ""
        Public MenuName As String = ""
        Public MenuTooltip As String = ""
        Public InsideControl As String = ""
        Public AfterControl As String = ""
        Public AddSeparatorBefore As Boolean = False
        Public AddSeparatorAfter As Boolean = False
        Public AfterInsertionMessage As String = ""
        Public TargetFile As String = ""
        Public SmallImage As Byte() = Nothing
        Public LargeImage As Byte() = Nothing
    End Class

    Private _CurrentFile as String = ""
    Private _FunctionFile As String = ""

    ''' <summary>
    ''' Save the current form to a project file
    ''' </summary>
    ''' <param name="Filename">Filename to use (with path)</param>
    Private Sub SaveProject(Filename As String)
        Dim Info As New MacroInfo()

        Info.MacroSource = TextBoxMacroSource.Text.Trim()
        Info.Comment = TextBoxComment.Text.Trim()
        Info.MenuName = TextBoxMenuName.Text.Trim()
        Info.MenuTooltip = TextBoxMenuToolTip.Text.Trim()
        Info.InsideControl = TextBoxInsideControl.Text.Trim()
        Info.AfterControl = TextBoxAfterControl.Text.Trim()
        Info.AddSeparatorBefore = CheckBoxAddSeparatorBefore.Checked
        Info.AddSeparatorAfter = CheckBoxAddSeparatorAfter.Checked
        Info.AfterInsertionMessage = TextBoxMessageAfterInsertion.Text.Trim()
        ' The target file is not a form field. It is the last function file written, or the one
        ' read from the opened project.
        Info.TargetFile = _FunctionFile
        ' Both images are Nothing when no image is loaded. ByteArrayToImage turns Nothing back
        ' into an empty picture box when the project is opened.
        Info.SmallImage = ImageToByteArray(PictureBoxSmallImage.Image)
        Info.LargeImage = ImageToByteArray(PictureBoxLargeImage.Image)
        Info.Description = TextBoxDescription.Text.Trim()
        Info.Publisher = TextBoxPublisher.Text.Trim()


        ' This StreamWriter replaces any existing file with the same name instead of appending to
        ' it.
        Dim Writer As New System.IO.StreamWriter(Filename)
        Dim Serializer As New XmlSerializer(Info.GetType)

        Serializer.Serialize(Writer, Info)
        Writer.Close()

    End Sub

    ''' <summary>
    ''' Convert a picture box image to a byte array for storage purposes
    ''' </summary>
    ''' <param name="MyImage">Image to convert</param>
    ''' <returns>Byte array of image</returns>
    Private Function ImageToByteArray(
                        MyImage As Image) As Byte()

        If IsNothing(MyImage) Then
            Return Nothing
        End If


        Dim Ms = New MemoryStream()
        ' The image is always stored as PNG, whatever format it was loaded from.
        MyImage.Save(Ms, ImageFormat.Png)
        Return Ms.ToArray()
    End Function

    ''' <summary>
    ''' Convert a byte array image to a standard image for use in a picture box
    ''' </summary>
    ''' <param name="MyByteArray">Byte array representing an image</param>
    ''' <returns>Standard image</returns>
    Private Function ByteArrayToImage(MyByteArray As Byte()) As Image

        If IsNothing(MyByteArray) Then
            Return Nothing
        End If

        ' The stream is not closed because an image created by FromStream needs its stream for as
        ' long as the image is used.
        Return Image.FromStream(New MemoryStream(MyByteArray))
    End Function


    ''' <summary>
    ''' Open a project file and fill in the form with the read data
    ''' </summary>
    ''' <param name="Filename">Filename of project file to open</param>
    Private Sub OpenProject(Filename as String)
        If Not System.IO.File.Exists(Filename) then
            msgbox("Cannot find file!", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        Dim Reader As New StreamReader(Filename)

        'Use the Deserialize method to restore the object's state.
        Dim Serializer As New XmlSerializer(New MacroInfo().GetType)
        Dim Info As New MacroInfo


        ' Elements missing from the file keep the defaults set in MacroInfo, which are empty
        ' strings, False and Nothing.
        Try
            Info = Serializer.Deserialize(Reader)
        Finally
            Reader.Close()
        End Try

        TextBoxMacroSource.Text = Info.MacroSource
        TextBoxComment.Text = Info.Comment
        TextBoxMenuName.Text = Info.MenuName
        TextBoxMenuToolTip.Text = Info.MenuTooltip
        TextBoxInsideControl.Text = Info.InsideControl
        TextBoxAfterControl.Text = Info.AfterControl
        CheckBoxAddSeparatorBefore.Checked = Info.AddSeparatorBefore
        CheckBoxAddSeparatorAfter.Checked = Info.AddSeparatorAfter
        TextBoxMessageAfterInsertion.Text = Info.AfterInsertionMessage
        TextBoxDescription.Text = Info.Description
        TextBoxPublisher.Text = Info.Publisher
        _FunctionFile = Info.TargetFile
        PictureBoxSmallImage.Image = ByteArrayToImage(Info.SmallImage)
        PictureBoxLargeImage.Image = ByteArrayToImage(Info.LargeImage)


    End Sub

    ''' <summary>
    ''' Load small image from disk
    ''' </summary>
    ''' <param name="sender">Sender</param>
    ''' <param name="e">Arguments</param>
    Private Sub Button1_Click(
                    sender As Object, 
                    e As EventArgs) _
                        Handles Button1.Click

        OpenImage(False)
    End Sub


    ''' <summary>
    ''' Load big image from disk
    ''' </summary>
    ''' <param name="sender">Sender</param>
    ''' <param name="e">Arguments</param>
    Private Sub Button2_Click(
                    sender As Object,
                    e As EventArgs) _
                        Handles Button2.Click

        OpenImage(True)
    End Sub

    ''' <summary>
    ''' Show a dialog to open an image of the desired size
    ''' </summary>
    ''' <param name="LargeOrSmall">True to open a large image, false to open a small one</param>
    Private Sub OpenImage(
                LargeOrSmall As Boolean)

        Dim Path As String = ""


        Dim openFileDialog1 As New OpenFileDialog
        openFileDialog1.Filter = "Png icons (*.png)|*.png"
        openFileDialog1.FilterIndex = 1


        If openFileDialog1.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
            'Ohoh - don't continue
            Exit Sub
        End If

        Try

            Path = openFileDialog1.FileName
            If Not Path Is Nothing Then
                Dim MyImage As New Bitmap(Path)

                If LargeOrSmall = False Then
                    ' The size must match the 16 x 16 picture box exactly. On a wrong size the
                    ' previous image stays in place.
                    If MyImage.Width <> 16 Or MyImage.Height <> 16 Then
                        MsgBox("Small images must have a size of 16 x 16 pixels!", MsgBoxStyle.Exclamation)
                        MyImage.Dispose()
                        Exit Sub
                    End If
                    PictureBoxSmallImage.Image = MyImage
                    ' Normal mode draws the image at its real pixel size, which is the same as the
                    ' box size.
                    PictureBoxSmallImage.SizeMode = PictureBoxSizeMode.Normal
                Else
                    ' The size must match the 32 x 32 picture box exactly. On a wrong size the
                    ' previous image stays in place.
                    If MyImage.Width <> 32 Or MyImage.Height <> 32 Then
                        MsgBox("Large images must have a size of 32 x 32 pixels!", MsgBoxStyle.Exclamation)
                        MyImage.Dispose()
                        Exit Sub
                    End If
                    PictureBoxLargeImage.Image = MyImage
                    PictureBoxLargeImage.SizeMode = PictureBoxSizeMode.Normal
                End If

            End If

        Catch ex As Exception
            ' The two carriage return and line feed pairs put a blank line between the text and
            ' the error message.
            MessageBox.Show("Cannot read file from disk!" & Chr(13) & Chr(10) & Chr(13) & Chr(10) & ex.Message)
        End Try



    End Sub


    ''' <summary>
    ''' Load and existing project from disk
    ''' </summary>
    ''' <param name="sender">Sender</param>
    ''' <param name="e">Arguments</param>
    Private Sub ButtonOpenProject_Click(
                    sender As Object,
                    e As EventArgs) _
                        Handles ButtonOpenProject.Click

        Dim openFileDialog1 As New OpenFileDialog 
        openFileDialog1.Filter = "IXDAZA Macro projects (*.qdvmacroproject)|*.qdvmacroproject"
        openFileDialog1.FilterIndex = 1
        openFileDialog1.CheckFileExists = True
        openFileDialog1.CheckPathExists = True

        If openFileDialog1.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
            'Ohoh - don't continue
            Exit Sub
        End If


        Try
            OpenProject(openFileDialog1.FileName)
            ' The current file is only set after a successful open, so a failed open keeps the
            ' previous save dialog default.
            _CurrentFile = openFileDialog1.FileName
        
        Catch ex As Exception
            MsgBox("Cannot open project!" & Chr(13) & Chr(10) & Chr(13) & Chr(10) & ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub


    ''' <summary>
    '''  Save a project to disk
    ''' </summary>
    ''' <param name="sender">Sender</param>
    ''' <param name="e">Arguments</param>
    Private Sub ButtonSaveProject_Click(
                    sender As Object,
                    e As EventArgs) _
                        Handles ButtonSaveProject.Click

        Dim SaveDialog1 As New SaveFileDialog
        SaveDialog1.Filter = "IXDAZA Macro projects (*.qdvmacroproject)|*.qdvmacroproject"
        SaveDialog1.FilterIndex = 1
        SaveDialog1.CheckPathExists = True


        ' The dialog is prefilled with the last opened project so that saving again goes to the
        ' same file.
        If _CurrentFile <> "" Then
            SaveDialog1.InitialDirectory = System.IO.Path.GetDirectoryName(_CurrentFile)
            SaveDialog1.FileName = System.IO.Path.GetFileName(_CurrentFile)
        End If

        If SaveDialog1.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
            'Ohoh - don't continue
            Exit Sub
        End If


        Try
            SaveProject(SaveDialog1.FileName)

            MsgBox("Project was saved successfully!", MsgBoxStyle.Information)
          
        Catch ex As Exception
            MsgBox("Cannot save project!" & Chr(13) & Chr(10) & Chr(13) & Chr(10) & ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Browse for a source macro
    ''' </summary>
    ''' <param name="sender">Sender</param>
    ''' <param name="e">Arguments</param>
    Private Sub Button5_Click(
                    sender As Object,
                    e As EventArgs) _
                        Handles Button5.Click

        Dim openFileDialog1 As New OpenFileDialog
        openFileDialog1.Filter = "IXDAZA Macros (*.qdvmacro)|*.qdvmacro"
        openFileDialog1.FilterIndex = 1
        openFileDialog1.CheckFileExists = True
        openFileDialog1.CheckPathExists = True


        ' The dialog starts in the folder of the macro that is already selected.
        If Not TextBoxMacroSource.Text.Trim() = "" Then
            openFileDialog1.InitialDirectory = System.IO.Path.GetDirectoryName(TextBoxMacroSource.Text.Trim())
        End If

        If Not openFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Exit Sub
        End If

        TextBoxMacroSource.Text = openFileDialog1.FileName.Trim()

    End Sub


    ''' <summary>
    ''' Transform the current macro to an extended function and save it to disk
    ''' </summary>
    ''' <param name="sender">Sender</param>
    ''' <param name="e">Arguments</param>
    Private Sub Button3_Click(
                    sender As Object,
                    e As EventArgs) _
                        Handles Button3.Click

        ' Without a source macro there is no archive to append the data to.
        If TextBoxMacroSource.Text.Trim() = "" Then
            MsgBox("Must provide a macro source file!", MsgBoxStyle.Exclamation)
            Exit Sub
        End If


        Dim SaveDialog1 As New SaveFileDialog
        SaveDialog1.Filter = "IXDAZA Extended Function (*.qdvfunction)|*.qdvfunction"
        SaveDialog1.FilterIndex = 1
        SaveDialog1.CheckPathExists = True

        If Not _FunctionFile = "" Then
            SaveDialog1.InitialDirectory = System.IO.Path.GetDirectoryName(_FunctionFile)
            SaveDialog1.FileName = System.IO.Path.GetFileName(_FunctionFile)
        End If

        If SaveDialog1.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
            'Ohoh - don't continue
            Exit Sub
        End If

        Dim ProjectFile As String = ""
        Dim FuncTempFile As String = ""
        Try
            ' This path adds an extension to a fresh temporary name, for example
            ' "C:\Temp\tmp1A2.tmp" becomes "C:\Temp\tmp1A2.tmp.xml". Only the folder part is used
            ' for the fixed data file name below.
            ProjectFile = System.IO.Path.GetTempFileName() & ".xml"
            SaveProject(ProjectFile)

            If System.IO.File.Exists(System.IO.Path.GetDirectoryName(ProjectFile) & "\ExtendedFunctionData.xml") Then
                System.IO.File.Delete(System.IO.Path.GetDirectoryName(ProjectFile) & "\ExtendedFunctionData.xml")
            End If

            ' The data file gets this fixed name before it is appended to the archive. Rename
            ' raises an error when the target already exists, which is why any leftover file with
            ' this name is deleted first.
            Rename(ProjectFile, System.IO.Path.GetDirectoryName(ProjectFile) & "\ExtendedFunctionData.xml")

            FuncTempFile = System.IO.Path.GetTempFileName() & ".qdvfunction"
            ' The macro file is opened as a zip archive below and gets the data file added to it,
            ' so the macro has to be a zip archive. Working on a copy leaves the chosen source
            ' macro unchanged.
            System.IO.File.Copy(Me.TextBoxMacroSource.Text.Trim(), FuncTempFile)

            ' A failed append leaves the target file as it is.
            If AppendFileToArchive(System.IO.Path.GetDirectoryName(ProjectFile) & "\ExtendedFunctionData.xml", FuncTempFile) <> -1 Then
                MsgBox("Cannot append to archive!", MsgBoxStyle.Exclamation)
                Exit Sub
            End If

            ' File.Copy without the overwrite flag throws if the target exists, so an existing
            ' function file is deleted first.
            If System.IO.File.Exists(SaveDialog1.FileName) Then
                System.IO.File.Delete(SaveDialog1.FileName)
            End If
            System.IO.File.Copy(FuncTempFile, SaveDialog1.FileName)


            ' This is set only after the copy succeeded. It becomes the dialog default next time
            ' and is what SaveProject writes as TargetFile.
            _FunctionFile = SaveDialog1.FileName

            MsgBox("IXDAZA Extended Function was created successfully!", MsgBoxStyle.Information)

        Catch ex As Exception
            MsgBox("Cannot save project!" & Chr(13) & Chr(10) & Chr(13) & Chr(10) & ex.Message, MsgBoxStyle.Exclamation)
        Finally
            ' The temporary files go on every path, with the empty files that GetTempFileName made
            ' for the names the extensions were added to.
            If ProjectFile <> "" Then
                System.IO.File.Delete(ProjectFile)
                System.IO.File.Delete(System.IO.Path.GetDirectoryName(ProjectFile) & "\ExtendedFunctionData.xml")
                System.IO.File.Delete(System.IO.Path.ChangeExtension(ProjectFile, Nothing))
            End If
            If FuncTempFile <> "" Then
                System.IO.File.Delete(FuncTempFile)
                System.IO.File.Delete(System.IO.Path.ChangeExtension(FuncTempFile, Nothing))
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Append a file to a zip archive
    ''' </summary>
    ''' <param name="FileToAppend">File to append</param>
    ''' <param name="ArchiveName">Path to the archive to append the file to</param>
    ''' <returns>-1 in case of success, 0 in case of error, 1 if the zip component cannot be unlocked</returns>
    Private Function AppendFileToArchive(
                    FileToAppend As String,
                    ArchiveName As String) As Integer


        ' If the Temp variable is not set, this is only a backslash.
        Dim Path As String = System.Environment.GetEnvironmentVariable("Temp")  & "\"
        Dim success As Integer

        Dim zip As New Chilkat.Zip()
        zip.TempDir = Path


        success = 0

        ' Return 1 is kept apart from the 0 that a failed zip call gives. The caller only tests
        ' for -1, so both count as a failure there.
        If Not zip.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE") Then
            zip.Dispose()
            Return 1
        End If


        ' OpenZip returns a Boolean, and Visual Basic turns True into -1 and False into 0 when it
        ' stores it in an Integer. So -1 means success here and in the checks below.
        success = zip.OpenZip(ArchiveName)
        If (success <> -1) Then
            zip.Dispose()
            Return success
        End If


        ' To append just one file, do this:
        Dim saveExtraPath As Boolean = False
        success = zip.AppendOneFileOrDir(FileToAppend, saveExtraPath)
        If (success <> -1) Then
            zip.Dispose()
            Return success
        End If


        ' This writes the archive back to its own path, so the data file ends up inside the
        ' temporary function file.
        success = zip.WriteZipAndClose()
        zip.Dispose()

        Return success
    End Function

    Private Sub Label9_Click(
                    sender As Object,
                    e As EventArgs) _
                        Handles Label9.Click

    End Sub
End Class
