Imports System.IO
Imports System.Security.Cryptography

''' <summary>
''' Reads the fixed-size header text at the start of a data file: an Int32 length followed by that
''' many ASCII characters, padded to the given size.
''' </summary>
Friend Module HeaderReader
    Friend Sub ReadHeader(ByVal reader As BinaryReader, ByVal size As Integer, ByRef header As String)
        Dim bytes() As Byte = reader.ReadBytes(size)
        Dim length As Integer
        header = ""
        If size < 4 OrElse bytes.Length < size Then Exit Sub
        length = BitConverter.ToInt32(bytes, 0)
        If length < 0 OrElse length > size - 4 Then Exit Sub
        header = System.Text.Encoding.ASCII.GetString(bytes, 4, length)
    End Sub
End Module

Friend Module StreamHelper
    ''' <summary>
    ''' Gives the name of the strings file embedded for the language, or "" when none is; only
    ''' English (9) has one.
    ''' </summary>
    Friend Sub GetResourceName(ByVal lcid As Integer, ByRef resourceName As String)
        resourceName = ""
        If lcid = 9 Then FileFinder.Find(LanguageFiles.GetFileName(lcid), resourceName)
    End Sub
End Module

Friend Module LanguageFiles
    Friend Function GetFileName(ByVal lcid As Integer) As String
        Return lcid.ToString() & ColumnPosition.DatExtension
    End Function

    ''' <summary>
    ''' The strings file of the language in the Languages folder of the program folder.
    ''' </summary>
    Friend Sub GetFilePath(ByVal lcid As Integer, ByRef filePath As String)
        filePath = CallCounter.ProgramFolder & PathSettings.Separator & LanguagePaths.LanguagesFolder & PathSettings.Separator & GetFileName(lcid)
    End Sub
End Module

Friend Module FileFinder
    ''' <summary>
    ''' Gives the manifest resource name under which the file is embedded. The project has no root
    ''' namespace, so a file not found among the resources keeps its own name.
    ''' </summary>
    Friend Sub Find(ByVal fileName As String, ByRef resourceName As String)
        resourceName = fileName
        For Each name As String In System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceNames()
            If name.EndsWith("." & fileName, StringComparison.OrdinalIgnoreCase) Then
                resourceName = name
                Exit For
            End If
        Next
    End Sub
End Module

Friend Module Shutdown
    ''' <summary>
    ''' Closes every open window and ends the process; it does not return.
    ''' </summary>
    Friend Sub Terminate()
        On Error Resume Next
        For Each openForm As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            openForm.Close()
        Next
        End
    End Sub
End Module

''' <summary>
''' The key that checks the language files (LayerTable.Modulus, ListForms.Exponent).
''' </summary>
Friend Module FirstSignature
    Friend Rsa As RSACryptoServiceProvider
    Friend SignatureText As String
End Module

''' <summary>
''' The key that checks the embedded language chooser strings (CryptoSettings.Modulus).
''' </summary>
Friend Module SecondSignature
    Friend Rsa As RSACryptoServiceProvider
    Friend SignatureText As String
End Module

Friend Module CryptoSettings
    Friend Modulus As Byte()
    ''' <summary>
    ''' The language the user chose; PlayerRoutines.ValidateCulture replaces an unknown one with the
    ''' installed UI language.
    ''' </summary>
    Friend DefaultLcid As Integer = Globalization.CultureInfo.InstalledUICulture.LCID
    Friend KeyText As String
    Friend OffsetX As Integer
    Friend CachedKeys As Dictionary(Of String, String)
    Friend SingleCountText As String
    ''' <summary>
    ''' Indexed by track number; track counts are limited to 100 when read.
    ''' </summary>
    Friend TrackBounds(100) As Rectangle
    Friend MciEnabled As Boolean
    Friend SoundEnabled As Boolean
    Friend PlaybackEnabled As Boolean
    Friend TotalTimes() As Long
    Friend TileCount As Integer
    Friend CanvasWidth As Integer
End Module

Friend Module CurrentLanguage
    Friend Lcid As Integer
End Module

Friend Module StartupInfo
    Friend Section As Integer
    Friend MenuCaption6 As String
End Module

Friend Module HelpState
    Friend HelpTopic As String

    Friend Sub Reset()
        HelpTopic = ""
    End Sub
End Module

Friend Module HelpFiles
    Friend HelpFile As String
End Module

Friend Module HelpIndex
    Friend Index As Integer
End Module

Friend Module MenuTexts
    ''' <summary>
    ''' Indexed by caption number, 0 to 46; numbers without a caption hold the number itself.
    ''' </summary>
    Friend Captions() As String
    Friend MenuTitle As String
End Module

''' <summary>
''' The window whose Load is running; the language step localizes the window found here.
''' </summary>
Friend Module ActiveForms
    Friend Current As Form
End Module

Friend Module PreviewState
    Friend Caption As String
    Friend UseFirstSet As Boolean

    Friend Function IsPreviewVisible() As Boolean
        Return DialogHost.Preview IsNot Nothing AndAlso DialogHost.Preview.Visible
    End Function
End Module

Friend Module DialogHost
    Friend Preview As PrintPreviewForm

    ''' <summary>
    ''' A dialog (the Yes/No box, the About box) is closing: the window beneath it takes the
    ''' activation back, the player while it is shown, otherwise the main window.
    ''' </summary>
    Friend Sub Release()
        If FormRegistry.PlayerForm.Visible Then
            FormRegistry.PlayerForm.Activate()
        Else
            MainHost.Main.Activate()
        End If
    End Sub
End Module
