''' <summary>
''' Whole files read through TextFormatter.ProcessDataFromByteRange, and the signed block check.
''' </summary>
Public Class FileReadTests

    ''' <summary>
    ''' The VB error number the action raises, or 0.
    ''' </summary>
    Friend Shared Function ErrorOf(ByVal action As Action) As Integer
        Try
            action()
        Catch ex As Exception
            Return Err.Number
        End Try
        Return 0
    End Function

    <Fact>
    Public Sub LoadFileGivesTheFileAsText()
        Dim path As String = System.IO.Path.GetTempFileName()
        File.WriteAllBytes(path, System.Text.Encoding.ASCII.GetBytes("Pagina 1" & vbCrLf & "Pagina 2"))
        Dim success As Boolean
        Dim text As String = Nothing
        AppHelpers.LoadFile(path, success, text)
        File.Delete(path)
        Assert.True(success)
        Assert.Equal("Pagina 1" & vbCrLf & "Pagina 2", text)
        ' A file that is not there ends in the handler: False and "".
        AppHelpers.LoadFile(path, success, text)
        Assert.False(success)
        Assert.Equal("", text)
    End Sub

    <Fact>
    Public Sub ReadFileContentsExtractsToATempFile()
        Dim path As String = System.IO.Path.GetTempFileName()
        Dim bytes() As Byte = {79, 103, 103, 83, 0, 2, 255, 1}
        File.WriteAllBytes(path, bytes)
        Dim found As Boolean
        Dim copy As String = Nothing
        CanvasHelpers.ReadFileContents(path, 1, found, copy)
        File.Delete(path)
        Try
            Assert.True(found)
            Assert.NotEqual(path, copy)
            Assert.Equal(bytes, File.ReadAllBytes(copy))
        Finally
            File.Delete(copy)
        End Try
    End Sub

    <Fact>
    Public Sub SignedBlockIsRefusedWithoutTheKey()
        Dim path As String = System.IO.Path.GetTempFileName()
        Dim block(128 + 20 - 1) As Byte
        For i As Integer = 0 To block.Length - 1
            block(i) = CByte(i Mod 200)
        Next
        File.WriteAllBytes(path, block)
        Dim destination As Stream = New MemoryStream()
        Using source As New FileStream(path, FileMode.Open, FileAccess.Read)
            ' The key stays missing, so the check refuses the block and nothing is copied.
            Assert.NotEqual(0, ErrorOf(Sub() CoreRoutines.ExtractPackage(source, 0, 1, 1, -1, 10, 0, 0, 12, 8, 0, 0, destination)))
            Assert.Equal(0L, destination.Length)
            ' A block shorter than its lengths raises 1001 before the check.
            Assert.Equal(1001, ErrorOf(Sub() CoreRoutines.ExtractPackage(source, 0, 1, 1, -1, 10, 0, 0, 40, 8, 0, 0, destination)))
        End Using
        File.Delete(path)
    End Sub

    <Fact>
    Public Sub CopySectionLeavesTheExtraBytesOut()
        Dim path As String = System.IO.Path.GetTempFileName()
        File.WriteAllBytes(path, New Byte() {9, 9, 1, 2, 3, 4, 5, 0, 0, 0})
        Dim destination As Stream = New MemoryStream()
        Using source As New FileStream(path, FileMode.Open, FileAccess.Read)
            source.Position = 2
            ChartStorage.CopySection(source, 10, 2, 5, 3, destination)
            Assert.Equal(New Byte() {1, 2, 3, 4, 5}, CType(destination, MemoryStream).ToArray())
            ' A section that runs past the end of the file raises 1001.
            source.Position = 2
            Assert.Equal(1001, ErrorOf(Sub() ChartStorage.CopySection(source, 10, 2, 5, 4, destination)))
        End Using
        File.Delete(path)
    End Sub

End Class
