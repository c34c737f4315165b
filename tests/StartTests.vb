<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The language check at the start, and what the start does after the language steps.
''' </summary>
Public Class StartTests

    ''' <summary>
    ''' Writes a strings file: its 62-byte header (length and ASCII text), then the given bytes.
    ''' </summary>
    Private Shared Function WriteStringsFile(ByVal header As String, ByVal rest() As Byte) As String
        Dim path As String = System.IO.Path.GetTempFileName()
        Using writer As New BinaryWriter(File.Create(path))
            Dim text() As Byte = System.Text.Encoding.ASCII.GetBytes(header)
            writer.Write(text.Length)
            writer.Write(text)
            writer.Write(New Byte(58 - text.Length - 1) {})
            writer.Write(rest)
        End Using
        Return path
    End Function

    <Fact>
    Public Sub WrongHeaderLoadsNothing()
        Dim path As String = WriteStringsFile("Another program/Language dependent strings/", New Byte(2000) {})
        Dim loaded As Boolean = True
        StatusTexts.StatusLine = Nothing
        Call New LanguageForm().LoadLanguageFile(2, path, 0, 1, loaded)
        Assert.False(loaded)
        Assert.Null(StatusTexts.StatusLine)
        File.Delete(path)
    End Sub

    <Fact>
    Public Sub BadSignatureLoadsNothing()
        Dim rest(2000) As Byte
        For i As Integer = 0 To rest.Length - 1
            rest(i) = CByte(i Mod 251)
        Next
        Dim path As String = WriteStringsFile(TeacherStrings.StringsPath, rest)
        Dim loaded As Boolean = True
        StatusTexts.StatusLine = Nothing
        Call New LanguageForm().LoadLanguageFile(2, path, 0, 1, loaded)
        Assert.False(loaded)
        Assert.Null(StatusTexts.StatusLine)
        File.Delete(path)
    End Sub

    <Fact>
    Public Sub StartProgramCreatesAndJoinsTheWindows()
        MainHost.Main = Nothing
        FormRegistry.PlayerForm = Nothing
        Try
            StartUp.StartProgram()
            Assert.IsType(Of MainWindow)(MainHost.Main)
            Assert.IsType(Of AudioPlayerForm)(FormRegistry.PlayerForm)
            Assert.IsType(Of PagedListForm)(ListForms.PagedList)
            Assert.True(MainHost.Main.Visible)
            Assert.False(FormRegistry.PlayerForm.Visible)
        Finally
            If FormRegistry.PlayerForm IsNot Nothing Then FormRegistry.PlayerForm.Dispose()
            If MainHost.Main IsNot Nothing Then MainHost.Main.Dispose()
            If ListForms.PagedList IsNot Nothing Then ListForms.PagedList.Dispose()
            If OpenForms.SidePanel IsNot Nothing Then OpenForms.SidePanel.Dispose()
            OpenForms.SidePanel = Nothing
            ListForms.PagedList = Nothing
            MainHost.Main = Nothing
            FormRegistry.PlayerForm = Nothing
        End Try
    End Sub

End Class
