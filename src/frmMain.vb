Public Class frmMain

    ''' <summary>The pages written so far for the current document.</summary>
    Public iActualPageCount As Integer

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' The settings are saved on exit (SaveMySettingsOnExit).
        pgSettings.SelectedObject = My.Settings
    End Sub

    ''' <summary>Appends the entry, with date and time, to the log file in My.Settings.LogPath and to the log box.</summary>
    Public Sub WriteLogEntry(ByVal entry As String)
        Dim line As String = Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & entry & Environment.NewLine
        File.AppendAllText(Path.Combine(My.Settings.LogPath, "ZENRATOR.log"), line)
        txtLog.AppendText(line)
    End Sub

    Private Sub btnConvert_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnConvert.Click
        Using dlg As New OpenFileDialog
            dlg.Multiselect = True
            dlg.Filter = "Scanned pages (*.tif;*.tiff;*.jpg;*.jpeg)|*.tif;*.tiff;*.jpg;*.jpeg|All files (*.*)|*.*"
            If dlg.ShowDialog(Me) = DialogResult.OK Then ConvertDocument(dlg.FileNames)
        End Using
    End Sub

    ''' <summary>
    ''' Converts the document's files in the given order into pages numbered 0001, 0002, ...
    ''' A file that fails is logged and the next one goes on.
    ''' </summary>
    Public Sub ConvertDocument(ByVal fileNames As String())
        Dim tiffUtil As New TiffUtility
        Dim docNumber As String = txtDocNumber.Text
        Dim destinationPath As String = txtDestination.Text

        iActualPageCount = 0
        For Each fileName In fileNames
            Try
                Select Case Path.GetExtension(fileName).ToLower
                    Case ".tif", ".tiff"
                        tiffUtil.SplitMultiPageTiff(fileName, docNumber, destinationPath, iActualPageCount)
                    Case Else
                        tiffUtil.ConvertJpegToTiff(fileName, docNumber, destinationPath, iActualPageCount + 1)
                End Select
            Catch ex As Exception
                WriteLogEntry(docNumber & "> " & fileName & ": " & ex.Message)
            End Try
        Next
        WriteLogEntry(docNumber & "> " & iActualPageCount & " pages written to " & destinationPath)
    End Sub

End Class
