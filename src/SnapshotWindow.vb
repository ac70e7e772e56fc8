''' <summary>
''' Shows one aspect's graphic at a time and exports it: a PNG picture of it to the output folder
''' and its GDL text, encrypted under the key file in the GDL folder, to the input folder.
''' </summary>
Public Class SnapshotWindow
    Inherits Window
    ''' <summary>
    ''' True once the export of the last graphic is written, so that MainWindow may hand on the next.
    ''' </summary>
    Public isDone As Boolean
    Private mPrivateKeyPath As String
    Private mInputPath As String
    Private mOutputPath As String
    Private mGDLPath As String
    Private mExportTimer As New DispatcherTimer()
    Private mFileName As String
    Private mGdlText As String

    Public Sub New(privateKeyPath As String, inputPath As String, outputPath As String, gdlPath As String, timerInterval As Integer, caption As String)
        mPrivateKeyPath = privateKeyPath
        mInputPath = inputPath
        mOutputPath = outputPath
        mGDLPath = gdlPath
        Title = caption
        mExportTimer.Interval = New TimeSpan(0, 0, 0, 0, timerInterval)
        AddHandler mExportTimer.Tick, AddressOf ExportGraphic
    End Sub

    ''' <summary>
    ''' Shows the aspect's graphic as the object manager hands it over; the export follows
    ''' timerInterval milliseconds later, once it has rendered. MainWindow applies the flag already.
    ''' </summary>
    Public Sub GetGraphic(oObject As ABBObject, oAspect As ABBAspect, objectManager As IDisposableObjectManager, flag As String)
        Dim oGraphic As GdlGraphic = objectManager.GetGraphic(oAspect)
        Content = oGraphic.Element
        mGdlText = oGraphic.GdlText
        mFileName = oObject.Name & "_" & oAspect.Name
        mExportTimer.Start()
    End Sub

    Private Sub ExportGraphic(sender As Object, e As EventArgs)
        mExportTimer.Stop()
        Dim oElement As FrameworkElement = Content
        Dim oBitmap As New RenderTargetBitmap(CInt(oElement.ActualWidth), CInt(oElement.ActualHeight), 96, 96, PixelFormats.Pbgra32)
        oBitmap.Render(oElement)
        Dim oEncoder As New PngBitmapEncoder()
        oEncoder.Frames.Add(BitmapFrame.Create(oBitmap))
        Using oPicture As FileStream = File.Create(mOutputPath & mFileName & ".png")
            oEncoder.Save(oPicture)
        End Using
        File.WriteAllText(mInputPath & mFileName & ".gdl", KeyTools(mPrivateKeyPath).EncryptString(mGdlText))
        isDone = True
    End Sub

    ''' <summary>
    ''' The decrypted text of one file of the input folder.
    ''' </summary>
    Public Function Decrypt(sFile As String, privateKeyPath As String) As String
        Return KeyTools(privateKeyPath).DecryptString(File.ReadAllText(sFile))
    End Function

    Private Function KeyTools(privateKeyPath As String) As AesSimpleTools
        Return New AesSimpleTools(File.ReadAllText(mGDLPath & privateKeyPath))
    End Function

    ''' <summary>
    ''' Stops an export that is still waiting and closes the window. A window that was never shown
    ''' is left to the program's shutdown, since MainWindow's constructor shows it after closing.
    ''' </summary>
    Public Sub Dispose()
        mExportTimer.Stop()
        If IsLoaded Then
            Close()
        End If
    End Sub
End Class
