Imports System.IO
Imports System.Text
Imports System.Security.Cryptography
Imports System.Runtime.CompilerServices

''' <summary>
''' Reads signed, DES-encrypted language data from a file on disk or from an embedded resource, and
''' copies its strings into forms and shared text holders. One stream is open at a time, through
''' DataStream and Reader. A loader opens it, verifies and decrypts the key block and the section
''' table, and then calls Localize* routines. Each of those calls LoadSection and pulls strings in
''' sequence with NextString. The strings carry no names, so each routine's order of NextString
''' calls is the data format: adding or removing a call shifts every later string.
''' </summary>
Friend Class LanguageForm

    ''' <summary>
    ''' Decrypted size of the resource table: three positions, three encrypted lengths and three
    ''' plain lengths, which is 9 Int32 values of 4 bytes each, or 36 bytes.
    ''' </summary>
    Friend Const IndexDataLength As Integer = 36
    Friend DesKey() As Byte
    ''' <summary>
    ''' Plain (decrypted) byte length of each of the three resource string blocks. ReadResourceTable
    ''' fills it, and LoadResourceStrings passes it as the exact size Decrypt must produce.
    ''' </summary>
    Friend SeedTable(2) As Integer
    Friend Reader As BinaryReader
    ''' <summary>
    ''' Byte length of each image inside ImageData, parallel to ImageOffsets and ImageTags.
    ''' LoadImageTable fills it.
    ''' </summary>
    Friend TableB() As Integer
    Friend Const ResourceCount As Integer = 3
    ''' <summary>
    ''' Cursor into CurrentStrings. LoadSection and LoadResourceStrings reset it to -1, so the first
    ''' NextString after a load returns element 0.
    ''' </summary>
    Friend StringIndex As Integer
    ''' <summary>
    ''' 63 sections times 3 Int32 tables (positions, signed lengths, plain lengths) times 4 bytes
    ''' gives 756 bytes of plaintext.
    ''' </summary>
    Friend Const SectionTableLength As Integer = 756
    Friend Const LastSection As Integer = 62
    ''' <summary>
    ''' Equals LastSection + 1. The section arrays are declared with upper bound LastSection, so
    ''' they hold 63 entries indexed 0 to 62.
    ''' </summary>
    Friend Const SectionCount As Integer = 63
    ''' <summary>
    ''' 206 = 62 + KeyBlockLength (144), the header length passed to ReadHeader plus the signed key
    ''' block. The loaders seek here explicitly rather than trusting where ReadSignedKeys left the
    ''' stream.
    ''' </summary>
    Friend Const SectionTableOffset As Integer = 206
    ''' <summary>
    ''' A 1024-bit RSA key gives 128-byte signatures (1024 / 8). Every signed block in these files
    ''' starts with one.
    ''' </summary>
    Friend Const SignatureLength As Integer = 128
    ''' <summary>
    ''' Language id for each resource table slot: entry i of ResourcePositions, ResourceLengths and
    ''' SeedTable belongs to LanguageIds(i). LoadResourceFile looks up the slot by matching against
    ''' this array.
    ''' </summary>
    Friend LanguageIds() As Integer = {9, 12, 16}
    ''' <summary>
    ''' Decrypted length of each section, the exact byte count Decrypt must return for it.
    ''' </summary>
    Friend SectionLengths(LastSection) As Integer
    Friend DesIV() As Byte
    Friend Const ResourceTableOffset As Integer = 128
    Friend DataStream As Stream
    Friend ImageData() As Byte
    Friend ResourceLengths(2) As Integer
    ''' <summary>
    ''' Signature (128) plus key material (16). In a resource file this is also the position where
    ''' ReadResourceTable starts, because the keys begin at 128 and take 16 bytes.
    ''' </summary>
    Friend Const KeyBlockLength As Integer = 144
    ''' <summary>
    ''' The 756-byte section table padded to the next multiple of the 8-byte DES block, which is
    ''' 760, as stored encrypted.
    ''' </summary>
    Friend Const SectionTableDataLength As Integer = 760
    ''' <summary>
    ''' Start of each image within ImageData, not within the file.
    ''' </summary>
    Friend ImageOffsets() As Integer
    ''' <summary>
    ''' Encrypted size of the 36-byte resource table after padding to the DES block: 40.
    ''' </summary>
    Friend Const IndexBlockLength As Integer = 40
    ''' <summary>
    ''' Eight bytes of DES key followed by eight bytes of IV.
    ''' </summary>
    Friend Const KeyMaterialLength As Integer = 16
    ''' <summary>
    ''' Strings of the section last decoded. Every LoadSection or LoadResourceStrings call replaces
    ''' them, so a routine must read all it needs before the next section load.
    ''' </summary>
    Friend CurrentStrings() As String
    ''' <summary>
    ''' Absolute stream positions of the three resource blocks, read by ReadResourceTable.
    ''' </summary>
    Friend ResourcePositions(2) As Integer
    ''' <summary>
    ''' Absolute stream position of each section's signed block, read by ReadSectionTable.
    ''' </summary>
    Friend SectionPositions(LastSection) As Integer
    ''' <summary>
    ''' Stored length of each section block including its 128-byte signature. Subtracting 128 gives
    ''' the encrypted length that LoadSection reads after the signature.
    ''' </summary>
    Friend SectionSignedLengths(LastSection) As Integer
    ''' <summary>
    ''' Tag value for each image, handed out with the images by LoadImages.
    ''' </summary>
    Friend ImageTags() As Integer
    Friend ImageCount As Integer
    Friend Cipher As SymmetricAlgorithm

    ''' <summary>
    ''' The section holds the dialog title and then the message label. The Yes and No buttons get
    ''' texts that LoadCommonTexts stored in DialogTexts.NoText and DisplayDefaults.ThemeName, not
    ''' strings from this section.
    ''' </summary>
    Friend Sub LocalizeConfirmDialog(ByVal section As Integer)
        LoadSection(section)
        With TimerSettings.ConfirmForm
            NextString(.Text)
            NextString(.MessageLabel.Text)
        End With
        With TimerSettings.ConfirmForm
            .NoButton.Text = DialogTexts.NoText
            .YesButton.Text = DisplayDefaults.ThemeName
        End With
    End Sub

    ''' <summary>
    ''' Reads six strings in order into the message holder. If the section holds fewer, NextString
    ''' indexes past the end of CurrentStrings, and the error unwinds to the handler of the loader
    ''' that is running.
    ''' </summary>
    Friend Sub LocalizeMessages(ByVal section As Integer)
        LoadSection(section)
        With AppForms.MessageSet
            NextString(.Message1)
            NextString(.Message2)
            NextString(.Message3)
            NextString(.Message4)
            NextString(.Message5)
            NextString(.Message6)
        End With
    End Sub

    ''' <summary>
    ''' Reads 33 strings in a fixed order, first control captions and then the preview's internal
    ''' texts such as filters, suffixes and messages. The confirm button reuses the shared close
    ''' text instead of taking one from the section.
    ''' </summary>
    Friend Sub LocalizePrintPreview(ByVal section As Integer)
        LoadSection(section)
        With DialogHost.Preview
            NextString(.Text)
            NextString(.CaptionLabel.Text)
            NextString(.TitleLabel.Text)
            NextString(.ValueLabel.Text)
            NextString(.DescriptionLabel.Text)
            NextString(.PrimaryGroup.Text)
            NextString(.ThirdRadioButton.Text)
            NextString(.FourthRadioButton.Text)
            NextString(.SecondaryGroup.Text)
            NextString(.FirstRadioButton.Text)
            NextString(.SecondRadioButton.Text)
            NextString(.DetailsGroupBox.Text)
            NextString(.HoverGroup.Text)
            NextString(.ScanGroupBox.Text)
            NextString(.ActionButton.Text)
            NextString(.SecondaryButton.Text)
            NextString(._fileFilter)
            NextString(._summaryText)
            NextString(._sourcePath)
            NextString(._localeCode)
            NextString(._unitText)
            NextString(.InchLabel)
            NextString(.CmLabel)
            NextString(._inchSuffix)
            NextString(._cmSuffix)
            NextString(._onePageSuffix)
            NextString(._pagesSuffixFormat)
            NextString(._noteText)
            NextString(._statusText)
            NextString(._failureMessage)
            NextString(._noPrinterMessage)
            NextString(._fileExtension)
            NextString(._dataKey)
        End With
        With DialogHost.Preview
            .ConfirmButton.Text = CloseTexts.CloseText
        End With
    End Sub

    ''' <summary>
    ''' Reads captions, then several lists whose sizes are set by the counts passed to
    ''' ReadStringArray; each count is also the number of strings consumed. The close button takes
    ''' the shared close text.
    ''' </summary>
    Friend Sub LocalizeToolWindow(ByVal section As Integer)
        LoadSection(section)
        With ToolForms.ToolWindow
            NextString(.Text)
            NextString(.Caption)
            ReadStringArray(8, .Options)
            ' The fifth option is blanked after reading. Its string is still consumed, so the
            ' strings after it stay in step.
            .Options(4) = ""
            NextString(.Text1)
            ReadStringArray(1, .List1)
            ReadStringArray(9, .List2)
            ReadStringArray(9, .List3)
            NextString(.Text2)
            ReadStringArray(3, .List4)
            NextString(.Text3)
            ReadStringArray(7, .List5)
            NextString(.Text4)
            NextString(.Text5)
            ReadStringArray(3, .List6)
            NextString(.Text6)
            NextString(.Text7)
            ReadStringArray(7, .List7)
            NextString(.ApplyButton.Text)
            NextString(.ResetButton.Text)
            NextString(.DefaultButton.Text)
            NextString(.Text8)
            NextString(.Text9)
            NextString(.Text10)
            NextString(.Text11)
            NextString(.Text12)
            NextString(.Text13)
        End With
        With ToolForms.ToolWindow
            .CloseButton.Text = CloseTexts.CloseText
        End With
    End Sub

    ''' <summary>
    ''' Only two strings are read for the player form.
    ''' </summary>
    Friend Sub LocalizeAudioPlayer(ByVal section As Integer)
        LoadSection(section)
        With FormRegistry.PlayerForm
            NextString(.Text1)
            NextString(.Text2)
        End With
    End Sub

    ''' <summary>
    ''' Uses FillStringList, which works like ReadStringArray: the counts 8, 6 and 2 fix both the
    ''' array sizes and how many strings are consumed.
    ''' </summary>
    Friend Sub LocalizeSettingsForm(ByVal section As Integer)
        LoadSection(section)
        With FormHolder.SettingsDialog
            NextString(.Text)
            NextString(.Text1)
            FillStringList(8, .Options)
            ' The fifth option is cleared after its string has been read, so Text2 still gets the
            ' ninth string of the section.
            .Options(4) = ""
            NextString(.Text2)
            FillStringList(6, .List1)
            NextString(.Text3)
            FillStringList(2, .List2)
            NextString(.Text4)
            NextString(.Text5)
        End With
        With FormHolder.SettingsDialog
            .CloseButton.Text = CloseTexts.CloseText
        End With
    End Sub

    ''' <summary>
    ''' Builds the second verification key only when none exists. VerifySignature releases it after
    ''' each use, so every check with key kind 2 builds it again. Only the modulus and exponent are
    ''' imported, which is enough for VerifyHash. PersistKeyInCsp = False keeps the key out of a
    ''' stored key container.
    ''' </summary>
    Friend Sub LoadSecondKey()
        If SecondSignature.Rsa IsNot Nothing Then
            Exit Sub
        End If
        SecondSignature.Rsa = New RSACryptoServiceProvider(1024)
        SecondSignature.Rsa.PersistKeyInCsp = False
        Dim parameters As RSAParameters
        parameters.Modulus = CryptoSettings.Modulus
        parameters.Exponent = LanguageSettings.KeyBytes
        SecondSignature.Rsa.ImportParameters(parameters)
    End Sub

    ''' <summary>
    ''' Loads the images kept in section 0 of a language file. Source 1 opens an embedded resource
    ''' by name and source 2 opens a file path. It follows the same steps as LoadLanguageFile up to
    ''' the section table, then calls LoadImageTable and LoadImages. loaded is True only when every
    ''' step succeeds; images and tags change only if LoadImages is reached.
    ''' </summary>
    Friend Sub LoadImageFile(ByVal source As Integer, ByVal fileName As String, ByVal reserved As Integer, ByRef loaded As Boolean, ByRef images() As Image, ByRef tags() As Integer)
        Dim header As String = Nothing
        ' Any runtime error here or in the routines called below jumps to L3, including each
        ' Err.Raise(1007) for short reads or failed signatures.
        On Error GoTo L3
        If source = 1 Then
            ' GetManifestResourceStream returns Nothing for an unknown name. The BinaryReader
            ' constructor then throws, and control reaches L3.
            DataStream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(fileName)
        End If
        If source = 2 Then
            DataStream = New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read)
        End If
        Reader = New BinaryReader(DataStream)
        HeaderReader.ReadHeader(Reader, 62, header)
        ' A header mismatch is not reported. The stream is only closed through L1, and loaded
        ' becomes False.
        If header <> "BrireLor/Teacher Player/Language dependent strings/2020.0/" Then
            GoTo L1
        End If
        ' The signed key block follows the header. It must be read first because every later block
        ' is decrypted with DesKey and DesIV.
        ReadSignedKeys()
        ' Positions the stream at the section table regardless of where the key read stopped.
        SeekTo(SectionTableOffset)
        ReadSectionTable()
        LoadImageTable()
        LoadImages(images, tags)
        Reader.Close()
        Reader = Nothing
        DataStream.Close()
        DataStream = Nothing
        loaded = True
        Exit Sub
' Common failure exit, reached from both L1 and L2.
L0:
        loaded = False
        Exit Sub
L1:
        PlayerRoutines.CloseReader(DataStream, Reader)
        GoTo L0
' Errors are ignored while closing, so a stream that is already broken cannot raise again during
' cleanup.
L2:
        On Error Resume Next
        PlayerRoutines.CloseReader(DataStream, Reader)
        GoTo L0
' Reports the error, then Resume L2 clears the pending error state before the cleanup runs.
L3:
        LineBuffer.Report()
        Resume L2
    End Sub

    ''' <summary>
    ''' Replaces values with a new array of count strings, each filled by NextString. A count of 0
    ''' gives an empty array and consumes no strings.
    ''' </summary>
    Friend Sub FillStringList(ByVal count As Integer, ByRef values() As String)
        values = New String(count - 1) {}
        Dim i As Integer
        For i = 0 To count - 1
            NextString(values(i))
        Next
    End Sub

    ''' <summary>
    ''' With source 1, section is a section number in an opened language file. With source 2, it is
    ''' a resource slot index (0 to 2) in a resource file opened by LoadResourceFile. After either
    ''' load, the reads that follow are the same.
    ''' </summary>
    Friend Sub LocalizeLanguageChooser(ByVal source As Integer, ByVal section As Integer)
        If source = 1 Then
            LoadSection(section)
        End If
        If source = 2 Then
            LoadResourceStrings(section)
        End If
        Dim i As Integer
        With Unused.LanguageWindow
            NextString(.Text)
            NextString(.FileMenu.Text)
            ' LocalizeMenuItem consumes one string per non-separator child, so the number of items
            ' in the File menu decides where HelpMenu's caption is read.
            LocalizeMenuItem(.FileMenu)
            NextString(.HelpMenu.Text)
            LocalizeMenuItem(.HelpMenu)
            ' The title is formatted from its current text and the program name. No string is
            ' taken from the section here.
            .TitleLabel.Text = TextFormatter.FormatMessage(.TitleLabel.Text, "Teacher Player", False)
            NextString(.StartButton.Text)
            NextString(.OkButton.Text)
            NextString(.CancelButton.Text)
            ' Reads one string per entry of the existing LanguageNames array. The array's length,
            ' set elsewhere, decides how many strings are consumed.
            For i = 0 To Unused.LanguageWindow.LanguageNames.Length - 1
                NextString(.LanguageNames(i))
            Next
        End With
    End Sub

    ''' <summary>
    ''' Reads 13 strings. The close button then gets one of two shared texts, depending on whether
    ''' the ruler is shown as a dialog.
    ''' </summary>
    Friend Sub LocalizeRulerWindow(ByVal section As Integer)
        LoadSection(section)
        With RulerForms.RulerForm
            NextString(.Text1)
            NextString(.Text2)
            NextString(.Text3)
            NextString(.Text4)
            NextString(.Text5)
            NextString(.Text6)
            NextString(.Text7)
            NextString(.Text8)
            NextString(.Text9)
            NextString(.Text10)
            NextString(.Text11)
            NextString(.Text12)
            NextString(.Text13)
        End With
        With RulerForms.RulerForm
            ' As a dialog the button shows the shared close text; otherwise it shows
            ' LookupTables.HeaderLabel. Both come from LoadCommonTexts.
            If .IsDialog Then
                .CloseButton.Text = CloseTexts.CloseText
            End If
            If Not .IsDialog Then
                .CloseButton.Text = LookupTables.HeaderLabel
            End If
        End With
    End Sub

    ''' <summary>
    ''' Section 2 fills 54 module-level texts in the fixed order below. Moving one line assigns
    ''' every later string to the wrong holder.
    ''' </summary>
    Friend Sub LoadSharedTexts(ByVal section As Integer)
        LoadSection(section)
        NextString(TitleTexts.Title)
        NextString(StatusTexts.StatusLine)
        NextString(ScrollTexts.ScrollText)
        NextString(InputTexts.InputText)
        NextString(FileTexts.OpenText)
        NextString(PageNumberState.PageLabel)
        NextString(SaveTexts.SaveText)
        NextString(PrintForms.PrintText)
        NextString(ScreenLayout.LayoutText)
        NextString(LanguageSettings.LanguageDirectory)
        NextString(RulerForms.RulerText)
        NextString(GridTexts.GridText)
        NextString(ColorTexts.ColorText)
        NextString(FirstSignature.SignatureText)
        NextString(LineTexts.LineText)
        NextString(SecondSignature.SignatureText)
        NextString(WidthTexts.WidthText)
        NextString(LoadCounter.LoadText)
        NextString(PreviewState.Caption)
        NextString(TimeColumns.TimeLabel)
        NextString(ExportOptions.ExportName)
        NextString(ColorTexts.ColorHint)
        NextString(ShapeTexts.Shape1)
        NextString(ColumnPosition.ColumnText)
        NextString(ShapeTexts.Shape2)
        NextString(BorderTexts.BorderText)
        NextString(FillTexts.Fill1)
        NextString(ToolTexts.ToolHint)
        NextString(ResourceTables.Text1)
        NextString(FillTexts.Fill2)
        NextString(ArrowTexts.ArrowText)
        NextString(FrameCounter.FrameText)
        NextString(RegionPainter.RegionText)
        NextString(ListTexts.ListHint)
        NextString(OverlayTexts.OverlayText)
        NextString(PenTexts.Pen1)
        NextString(BrushTexts.BrushText)
        NextString(PenTexts.Pen2)
        NextString(PageTexts.PageTitle)
        NextString(WindowTexts.Hint)
        NextString(PointerLayout.PointerText)
        NextString(NoteColumns.NoteText)
        NextString(CryptoSettings.KeyText)
        NextString(SizeColumns.SizeHeader)
        NextString(StorageTable.StorageText)
        NextString(FileTexts.SaveAsText)
        NextString(MarginTexts.MarginText)
        NextString(SpacingTexts.SpacingText)
        NextString(FontTexts.FontText)
        NextString(OptionForms.OptionsText)
        NextString(ExportTexts.ExportTitle)
        NextString(AppForms.AppText)
        NextString(FillTexts.Fill3)
        NextString(UnitTexts.UnitText)
    End Sub

    ''' <summary>
    ''' Chooses the first language that loads, from a list of candidate LCIDs, for the given target.
    ''' For each candidate it tries a file on disk and, for LCID 9 only, an embedded resource.
    ''' Failure is fatal for every target except 6. After loading, targets 1, 4 and 5 rebuild data
    ''' or toolbar layouts that depend on the new texts.
    ''' </summary>
    Friend Sub LoadLanguage(ByVal target As Integer)
        Dim loaded As Boolean
        Dim filePath As String = Nothing
        Dim lcid As Integer
        Dim resourceName As String = Nothing
        Dim candidates() As Integer
        Dim parentLcid, installedParentLcid As Integer
        Dim installedLcid As Integer
        ' Candidate two is the parent culture of the configured default. When the parent lookup
        ' returns LCID 127, the default LCID itself is used.
        parentLcid = New System.Globalization.CultureInfo(CryptoSettings.DefaultLcid).Parent.LCID
        If parentLcid = 127 Then
            parentLcid = CryptoSettings.DefaultLcid
        End If
        ' The installed UI culture and its parent (with the same 127 rule) become candidates three
        ' and four.
        installedLcid = System.Globalization.CultureInfo.InstalledUICulture.LCID
        installedParentLcid = New System.Globalization.CultureInfo(installedLcid).Parent.LCID
        If installedParentLcid = 127 Then
            installedParentLcid = installedLcid
        End If
        Dim message As String
        Dim i As Integer
        ' Order of preference: configured default, its parent, installed UI culture, its parent,
        ' then a fixed list. Duplicates are allowed; a repeated LCID is simply tried again.
        candidates = New Integer() {CryptoSettings.DefaultLcid, parentLcid, installedLcid, installedParentLcid, _
            9, 12, 10, 22, 7, 25, 16, 4, 31748, 57, 17, 1, 2, 3, 5, 6, 8, 11, 13, 14, 15, 18, 19, 20, 21, 24, _
            26, 27, 28, 29, 30, 31, 32, 33, 34, 35, 36, 37, 38, 39, 41, 42, 43, 44, 45, 47, 54, 55, 56, 62, 63, _
            64, 65, 67, 68, 70, 71, 73, 74, 75, 78, 79, 80, 86, 87, 90, 101, 127}
        For i = 0 To candidates.Length - 1
            lcid = candidates(i)
            ' GetFilePath maps an LCID to the expected file path. If that file is missing, no load
            ' is attempted for this candidate.
            LanguageFiles.GetFilePath(lcid, filePath)
            If File.Exists(filePath) Then
                LoadLanguageFile(2, filePath, 0, target, loaded)
                If loaded Then
                    Exit For
                End If
            End If
            ' LCID 9 is the only candidate with a built-in fallback, tried after its file on disk.
            ' An empty resource name skips the attempt.
            If lcid = 9 Then
                StreamHelper.GetResourceName(9, resourceName)
                If resourceName.Length > 0 Then
                    LoadLanguageFile(1, resourceName, 0, target, loaded)
                    If loaded Then
                        Exit For
                    End If
                End If
            End If
        Next
        ' loaded is still False only when every candidate failed. Target 6 then returns without a
        ' message, so help loading never aborts the program.
        If Not loaded Then
            If target <> 6 Then
                message = "English. The program has been damaged. Therefore the program will be aborted." & vbCrLf
                message &= "Français. Le programme a été alteré. Le program sera terminé." & vbCrLf
                message &= "Italiano. Questo programma è stato danneggiato, per cui verrà interrotto."
                MsgBox(message, MsgBoxStyle.Critical)
                Shutdown.Terminate()
                Exit Sub
            End If
        End If
        ' The LCID is recorded only when it differs from the configured default. Example: default
        ' 7 has no usable file, candidate 9 loads, and CurrentLanguage.Lcid becomes 9 unless it
        ' already is 9.
        If loaded AndAlso lcid <> CryptoSettings.DefaultLcid AndAlso lcid <> CurrentLanguage.Lcid Then
            CurrentLanguage.Lcid = lcid
        End If
        If target = 1 Then
            ' Element n of Captions is either MenuCaptionN or the placeholder string "n": 47
            ' entries, indices 0 to 46. Real captions sit at 1 to 7, 11, 21 to 24, 31, 32 and 41
            ' to 46, all filled by LoadCommonTexts just before.
            MenuTexts.Captions = New String() {"0", StatusTexts.MenuCaption1, LineCounters.MenuCaption2, _
                DocumentForms.MenuCaption3, LabelTexts.MenuCaption4, HelpTexts.MenuCaption5, _
                StartupInfo.MenuCaption6, PathTable.MenuCaption7, "8", "9", "10", LoadCounter.MenuCaption11, _
                "12", "13", "14", "15", "16", "17", "18", "19", "20", PageTexts.MenuCaption21, _
                ToolTexts.MenuCaption22, PromptTexts.MenuCaption23, LineCounters.MenuCaption24, _
                "25", "26", "27", "28", "29", "30", ScaleTexts.MenuCaption31, FormHolder.MenuCaption32, _
                "33", "34", "35", "36", "37", "38", "39", "40", ZoomTexts.MenuCaption41, _
                SpeedTexts.MenuCaption42, VolumeTexts.MenuCaption43, PageTexts.MenuCaption44, _
                RepeatTexts.MenuCaption45, MarkTexts.MenuCaption46}
        End If
        ' Button texts have changed, so visibility is reset and the toolbars rearranged to fit the
        ' new captions.
        If target = 4 Then
            TitleColumns.ViewerBar.ResetButtonVisibility()
            TitleColumns.ViewerBar.RefreshToolBar()
            ZoomForms.ZoomBar.ResetButtonVisibility()
            ZoomForms.ZoomBar.ArrangeToolBars()
            OptionForms.OptionsBar.ResetButtonVisibility()
            OptionForms.OptionsBar.ArrangeToolBars()
            DisplayConfig.ExtraBar.ResetButtonVisibility()
            DisplayConfig.ExtraBar.ArrangeToolBars()
        End If
        ' Only the toolbars of the window being localized are rearranged, matched by reference
        ' against ActiveForms.Current.
        If target = 5 Then
            If ActiveForms.Current Is ListForms.PagedList Then
                ListForms.PagedList.ResetButtonVisibility()
                ListForms.PagedList.ArrangeToolBars()
            End If
            If ActiveForms.Current Is NavigationHolder.Navigation Then
                NavigationHolder.Navigation.ResetButtonVisibility()
                NavigationHolder.Navigation.CenterToolBars()
            End If
            If ActiveForms.Current Is RichForms.Viewer Then
            End If
            If ActiveForms.Current Is TitleColumns.MainBar Then
                TitleColumns.MainBar.ResetButtonVisibility()
                TitleColumns.MainBar.ArrangeToolBars()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens one language file and fills the texts belonging to target. Source 1 is an embedded
    ''' resource and source 2 is a file on disk. The header, key block and section table are checked
    ''' and read first, and each target then loads its own fixed sections. loaded is True only if
    ''' every step ran without error.
    ''' </summary>
    Friend Sub LoadLanguageFile(ByVal source As Integer, ByVal fileName As String, ByVal reserved As Integer, ByVal target As Integer, ByRef loaded As Boolean)
        Dim header As String = Nothing
        ' Errors raised in any Localize*, LoadSection, VerifySignature or Decrypt call below end
        ' up at L3, because those routines have no handlers of their own.
        On Error GoTo L3
        If source = 1 Then
            DataStream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(fileName)
        End If
        If source = 2 Then
            DataStream = New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read)
        End If
        Reader = New BinaryReader(DataStream)
        HeaderReader.ReadHeader(Reader, 62, header)
        If header <> "BrireLor/Teacher Player/Language dependent strings/2020.0/" Then
            GoTo L1
        End If
        ReadSignedKeys()
        SeekTo(SectionTableOffset)
        ReadSectionTable()
        ' Target 1 reads section 1 of common texts, which many later targets reuse for OK, Cancel
        ' and Close captions.
        If target = 1 Then
            LoadCommonTexts(1)
        End If
        If target = 2 Then
            LoadSharedTexts(2)
        End If
        ' Target 3 localizes only holders that already exist. Both session routines load section
        ' 4, and each reload restarts the cursor, so both receive the same eight strings.
        If target = 3 Then
            If AppForms.MessageSet IsNot Nothing Then
                LocalizeMessages(3)
            End If
            If RegionPainter.SessionWindow IsNot Nothing Then
                LocalizeSessionWindow(4)
            End If
            If PageCounters.SessionData IsNot Nothing Then
                LocalizeSessionStore(4)
            End If
        End If
        ' Target 4 localizes the info window, the audio player, the page window and the fixed
        ' toolbars, using sections 5 to 11 in that call order.
        If target = 4 Then
            LocalizeInfoWindow(5)
            LocalizeViewerToolBar(6)
            LocalizeAudioPlayer(7)
            LocalizePageWindow(8)
            LocalizeZoomToolBar(9)
            LocalizeOptionsToolBar(10)
            LocalizeExtraToolBar(11)
        End If
        ' Target 5 localizes only the window that equals ActiveForms.Current, using sections 12 to
        ' 34. Both menu windows share section 12.
        If target = 5 Then
            If ActiveForms.Current Is StateMap.MenuForm Then
                LocalizeMenuWindow(12)
            End If
            If ActiveForms.Current Is MenuForms.MenuWindow2 Then
                LocalizeMenuWindow2(12)
            End If
            If ActiveForms.Current Is LineCounters.LineForm Then
                LocalizeLineWindow(13)
            End If
            If ActiveForms.Current Is LinkForms.LinkWindow Then
                LocalizeLinkWindow(14)
            End If
            If ActiveForms.Current Is GraphicsState2.GridWindow Then
                LocalizeGridWindow(15)
            End If
            If ActiveForms.Current Is ToolForms.ToolWindow Then
                LocalizeToolWindow(16)
            End If
            If ActiveForms.Current Is FormHolder.SettingsDialog Then
                LocalizeSettingsForm(17)
            End If
            If ActiveForms.Current Is PageIndexState.SearchWindow Then
                LocalizeSearchWindow(18)
            End If
            If ActiveForms.Current Is OptionForms.OptionsDialog Then
                LocalizeOptionsWindow(19)
            End If
            If ActiveForms.Current Is DialogHost.Preview Then
                LocalizePrintPreview(20)
            End If
            If ActiveForms.Current Is ListForms.PagedList Then
                LocalizePagedList(21)
            End If
            If ActiveForms.Current Is PrintForms.PrintWindow Then
                LocalizePrintWindow(22)
            End If
            If ActiveForms.Current Is NavigationHolder.Navigation Then
                LocalizeNavigation(23)
            End If
            If ActiveForms.Current Is DocumentForms.ConfirmForm Then
                LocalizeConfirmForm(24)
            End If
            If ActiveForms.Current Is RulerForms.RulerForm Then
                LocalizeRulerWindow(25)
            End If
            If ActiveForms.Current Is RichForms.Viewer Then
                LocalizeRichWindow(26)
            End If
            If ActiveForms.Current Is NoteForms.NoteWindow Then
                LocalizeNoteWindow(27)
            End If
            If ActiveForms.Current Is TitleColumns.MainBar Then
                LocalizeMainToolBar(28)
            End If
            If ActiveForms.Current Is AboutForms.ColorWindow Then
                LocalizeColorWindow(29)
            End If
            If ActiveForms.Current Is ListTexts.ListForm Then
                LocalizeListWindow(30)
            End If
            If ActiveForms.Current Is IconColumns.PreferencesForm Then
                LocalizePreferences(31)
            End If
            If ActiveForms.Current Is AboutForms.AboutForm Then
                LocalizeAboutForm(32)
            End If
            If ActiveForms.Current Is TimerSettings.ConfirmForm Then
                LocalizeConfirmDialog(33)
            End If
            If ActiveForms.Current Is ElapsedSeconds.PageViewer Then
                LocalizePageViewer(34)
            End If
        End If
        ' Target 6 takes its section number from StartupInfo.Section instead of a fixed one.
        If target = 6 Then
            LoadHelpTopic(StartupInfo.Section)
        End If
        ' Target 7 fills the language chooser from section 57 of the file.
        If target = 7 Then
            LocalizeLanguageChooser(1, 57)
        End If
        ' Successful path: BinaryReader.Close also closes the stream under it, and the fields are
        ' cleared so the next loader starts fresh.
        Reader.Close()
        Reader = Nothing
        DataStream.Close()
        DataStream = Nothing
        loaded = True
        Exit Sub
L0:
        loaded = False
        Exit Sub
L1:
        PlayerRoutines.CloseReader(DataStream, Reader)
        GoTo L0
L2:
        On Error Resume Next
        PlayerRoutines.CloseReader(DataStream, Reader)
        GoTo L0
L3:
        LineBuffer.Report()
        Resume L2
    End Sub

    ''' <summary>
    ''' Resource positions are absolute offsets from the start of the resource file.
    ''' </summary>
    Friend Sub SeekResource(ByVal index As Integer)
        DataStream.Position = ResourcePositions(index)
    End Sub

    ''' <summary>
    ''' The window title is fixed, and four labels come from the section. The action button reuses
    ''' WindowTexts.Caption from LoadCommonTexts.
    ''' </summary>
    Friend Sub LocalizeInfoWindow(ByVal section As Integer)
        LoadSection(section)
        With AppForms.InfoForm
            .Text = "Teacher Player"
            NextString(.Label1.Text)
            NextString(.Label2.Text)
            NextString(.Label3.Text)
            NextString(.Label4.Text)
        End With
        With AppForms.InfoForm
            .ActionButton.Text = WindowTexts.Caption
        End With
    End Sub

    ''' <summary>
    ''' Clears the topic and the file first, so they stay empty if loading the section fails. The
    ''' topic is taken directly at HelpIndex.Index rather than through the NextString cursor.
    ''' </summary>
    Friend Sub LoadHelpTopic(ByVal section As Integer)
        HelpState.HelpTopic = ""
        HelpFiles.HelpFile = ""
        LoadSection(section)
        HelpState.HelpTopic = CurrentStrings(HelpIndex.Index)
        If ColorPalette.Options(78) Then
            HelpFiles.HelpFile = ""
        End If
        If Not ColorPalette.Options(78) Then
            HelpFiles.HelpFile = ""
        End If
    End Sub

    ''' <summary>
    ''' Decodes section 0, which holds the image table. It has the same signed, encrypted form as a
    ''' string section, but its plaintext is a count, three Int32 tables of that many entries
    ''' (offsets, lengths, tags) and then the raw image bytes. The results go into fields that
    ''' LoadImages reads, so this must run first.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining Or MethodImplOptions.NoOptimization)>
    Friend Sub LoadImageTable()
        Dim offset As Integer
        Dim buffer() As Byte
        Dim count As Integer
        SeekSection(0)
        Dim decrypted() As Byte
        Dim plainLength As Integer
        Dim encrypted() As Byte
        ' The stored length includes the 128-byte signature, which is not encrypted.
        Dim encryptedLength As Integer = SectionSignedLengths(0) - 128
        plainLength = SectionLengths(0)
        Dim i As Integer
        Dim total As Integer = 128 + encryptedLength
        buffer = New Byte(total - 1) {}
        ' Reads the signature and the encrypted bytes in one block. Any shortfall raises 1007 for
        ' the caller's handler.
        count = DataStream.Read(buffer, 0, total)
        If count < total Then
            Err.Raise(1007)
        End If
        ' The signature covers only the encrypted bytes that follow it, so the data is verified
        ' before it is decrypted.
        VerifySignature(1, buffer, 128, encryptedLength)
        encrypted = New Byte(encryptedLength - 1) {}
        Array.Copy(buffer, 128, encrypted, 0, encryptedLength)
        decrypted = New Byte(plainLength - 1) {}
        Decrypt(encrypted, DesKey, DesIV, decrypted)
        offset = 0
        ' Example: with 2 images, the header takes 4 + 2*4*3 = 28 bytes, and ImageData receives
        ' the plaintext from byte 28 onward.
        ImageCount = BitConverter.ToInt32(decrypted, offset)
        offset += 4
        ImageOffsets = New Integer(ImageCount - 1) {}
        TableB = New Integer(ImageCount - 1) {}
        ImageTags = New Integer(ImageCount - 1) {}
        For i = 0 To ImageCount - 1
            ImageOffsets(i) = BitConverter.ToInt32(decrypted, offset)
            offset += 4
        Next
        For i = 0 To ImageCount - 1
            TableB(i) = BitConverter.ToInt32(decrypted, offset)
            offset += 4
        Next
        For i = 0 To ImageCount - 1
            ImageTags(i) = BitConverter.ToInt32(decrypted, offset)
            offset += 4
        Next
        ' Everything after the three tables is image bytes. ImageOffsets index into this array,
        ' not into the decrypted block.
        ImageData = New Byte(decrypted.Length - offset - 1) {}
        Array.Copy(decrypted, offset, ImageData, 0, ImageData.Length)
    End Sub

    ''' <summary>
    ''' Target 7 reloads for the language picked in the chooser window. Every other target goes
    ''' through the candidate search in LoadLanguage.
    ''' </summary>
    Friend Sub ApplyLanguage(ByVal target As Integer)
        If target <> 7 Then
            LoadLanguage(target)
        End If
        If target = 7 Then
            ReloadLanguage()
        End If
    End Sub

    ''' <summary>
    ''' The language step of a window as it loads (stage 5): ActiveForms.Current points at the
    ''' window only while the step runs.
    ''' </summary>
    Friend Sub LocalizeWindow(ByVal window As Form)
        ActiveForms.Current = window
        ' This goes through LoadLanguage, so the candidate search and the per-window toolbar
        ' rearrangement both run while this window is the current one.
        ApplyLanguage(5)
        ActiveForms.Current = Nothing
    End Sub

    ''' <summary>
    ''' Builds a new array of count strings from consecutive NextString calls. A count of 0 yields
    ''' an empty array and consumes nothing.
    ''' </summary>
    Friend Sub ReadStringArray(ByVal count As Integer, ByRef values() As String)
        values = New String(count - 1) {}
        Dim i As Integer
        For i = 0 To count - 1
            NextString(values(i))
        Next
    End Sub

    ''' <summary>
    ''' Reads ten strings in a fixed order and reuses the shared close text for the close button.
    ''' </summary>
    Friend Sub LocalizePrintWindow(ByVal section As Integer)
        LoadSection(section)
        With PrintForms.PrintWindow
            NextString(.Text)
            NextString(.OptionsGroup.Text)
            NextString(.RadioButton1.Text)
            NextString(.RadioButton2.Text)
            NextString(.RadioButton3.Text)
            NextString(.RadioButton4.Text)
            NextString(.Text1)
            NextString(.Text2)
            NextString(.Text3)
            NextString(.Text4)
        End With
        With PrintForms.PrintWindow
            .CloseButton.Text = CloseTexts.CloseText
        End With
    End Sub

    ''' <summary>
    ''' Reads the title and two texts of the note window.
    ''' </summary>
    Friend Sub LocalizeNoteWindow(ByVal section As Integer)
        LoadSection(section)
        With NoteForms.NoteWindow
            NextString(.Text)
            NextString(.Text1)
            NextString(.Text2)
        End With
    End Sub

    ''' <summary>
    ''' The title string is read into a local, has its ampersands removed, and is formatted with the
    ''' program name. The first tab's caption is fixed and consumes no string. The tab captions are
    ''' followed by five rich-text bodies.
    ''' </summary>
    Friend Sub LocalizeAboutForm(ByVal section As Integer)
        LoadSection(section)
        Dim title As String = Nothing
        With AboutForms.AboutForm
            NextString(title)
            ' Removing "&" drops mnemonic markers, so they do not appear literally in the window
            ' caption.
            .Text = TextFormatter.FormatMessage(title.Replace("&", ""), "Teacher Player", False)
            .IntroTab.Text = "Teacher Player"
            NextString(.ReferenceTab.Text)
            NextString(.FeatureTab.Text)
            NextString(.LicenseTab.Text)
            NextString(.CreditTab.Text)
            NextString(.IntroRtf)
            NextString(.ReferenceRtf)
            NextString(.FeatureRtf)
            NextString(.LicenseRtf)
            NextString(.CreditRtf)
        End With
        With AboutForms.AboutForm
            .ExitButton.Text = CloseTexts.CloseText
        End With
    End Sub

    ''' <summary>
    ''' Two strings come from the section, and the OK and Cancel buttons reuse common texts from
    ''' LoadCommonTexts.
    ''' </summary>
    Friend Sub LocalizeLinkWindow(ByVal section As Integer)
        LoadSection(section)
        With LinkForms.LinkWindow
            NextString(.Text)
            NextString(.Text1)
        End With
        With LinkForms.LinkWindow
            .OkButton.Text = ButtonTexts.OkText
            .CancelButton.Text = TemplateStrings.CancelText
        End With
    End Sub

    ''' <summary>
    ''' Four strings come from the section, and the OK and Cancel buttons reuse common texts.
    ''' </summary>
    Friend Sub LocalizeGridWindow(ByVal section As Integer)
        LoadSection(section)
        With GraphicsState2.GridWindow
            NextString(.Text)
            NextString(.Text1)
            NextString(.Text2)
            NextString(.Text3)
        End With
        With GraphicsState2.GridWindow
            .OkButton.Text = ButtonTexts.OkText
            .CancelButton.Text = TemplateStrings.CancelText
        End With
    End Sub

    ''' <summary>
    ''' Builds the first verification key once and keeps it in FirstSignature.Rsa for later checks.
    ''' Only the public modulus and exponent are imported, and PersistKeyInCsp = False keeps it out
    ''' of a stored key container.
    ''' </summary>
    Friend Sub LoadFirstKey()
        If FirstSignature.Rsa IsNot Nothing Then
            Exit Sub
        End If
        FirstSignature.Rsa = New RSACryptoServiceProvider(1024)
        FirstSignature.Rsa.PersistKeyInCsp = False
        Dim parameters As RSAParameters
        parameters.Modulus = LayerTable.Modulus
        parameters.Exponent = ListForms.Exponent
        FirstSignature.Rsa.ImportParameters(parameters)
    End Sub

    ''' <summary>
    ''' Checks an RSA signature over part of data, raising error 1007 on mismatch. The first
    ''' signatureSize bytes of data are the signature, and the next dataLength bytes are hashed with
    ''' MD5. Key kind 1 uses the cached first key; key kind 2 builds the second key and releases it
    ''' afterward.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining Or MethodImplOptions.NoOptimization)>
    Friend Sub VerifySignature(ByVal keyKind As Integer, ByVal data() As Byte, ByVal signatureSize As Integer, ByVal dataLength As Integer)
        Dim signature() As Byte
        signature = New Byte(signatureSize - 1) {}
        Array.Copy(data, signature, signatureSize)
        Dim hasher As New MD5CryptoServiceProvider()
        Dim rsa As RSACryptoServiceProvider = Nothing
        Dim hashName As String
        ' The hash covers bytes from signatureSize to signatureSize + dataLength - 1. Example: for
        ' the section table, bytes 128 to 887 of the 888-byte buffer.
        Dim hash() As Byte = hasher.ComputeHash(data, signatureSize, dataLength)
        If keyKind = 1 Then
            LoadFirstKey()
        End If
        If keyKind = 2 Then
            LoadSecondKey()
        End If
        If keyKind = 1 Then
            rsa = FirstSignature.Rsa
        End If
        If keyKind = 2 Then
            rsa = SecondSignature.Rsa
        End If
        hashName = "MD5"
        ' VerifyHash takes the OID of MD5, which CryptoConfig looks up from the name, so the
        ' signature must have been made over an MD5 hash.
        If rsa.VerifyHash(hash, CryptoConfig.MapNameToOID(hashName), signature) Then
        Else
            Err.Raise(1007)
        End If
        rsa = Nothing
        ' The second key lives only for one check and is cleared right after use.
        If keyKind = 2 Then
            ReleaseSecondKey()
        End If
    End Sub

    ''' <summary>
    ''' Section positions are absolute offsets read from the section table, so ReadSectionTable must
    ''' have run for this file first.
    ''' </summary>
    Friend Sub SeekSection(ByVal index As Integer)
        DataStream.Position = SectionPositions(index)
    End Sub

    ''' <summary>
    ''' Reads twelve strings in a fixed order and reuses the shared close text for the close button.
    ''' </summary>
    Friend Sub LocalizeOptionsWindow(ByVal section As Integer)
        LoadSection(section)
        With OptionForms.OptionsDialog
            NextString(.Text)
            NextString(.Label1.Text)
            NextString(.Label2.Text)
            NextString(.CheckBox1.Text)
            NextString(.CheckBox2.Text)
            NextString(.Button1.Text)
            NextString(.Label3.Text)
            NextString(.Label4.Text)
            NextString(.Button2.Text)
            NextString(.Button3.Text)
            NextString(.Text1)
            NextString(.Text2)
        End With
        With OptionForms.OptionsDialog
            .CloseButton.Text = CloseTexts.CloseText
        End With
    End Sub

    ''' <summary>
    ''' Reads twelve tooltip strings in first/second pairs, then four button captions, and keeps one
    ''' of the two tooltip sets according to PreviewState.UseFirstSet. Both sets are always read, so
    ''' the button captions keep their position in the section whichever set is chosen.
    ''' </summary>
    Friend Sub LocalizeMainToolBar(ByVal section As Integer)
        Dim firstTip6 As String = Nothing, firstTip1 As String = Nothing, secondTip3 As String = Nothing
        Dim firstTip3 As String = Nothing, secondTip5 As String = Nothing, secondTip1 As String = Nothing
        Dim secondTip4 As String = Nothing, firstTip2 As String = Nothing, firstTip4 As String = Nothing
        LoadSection(section)
        Dim firstTip5 As String = Nothing, secondTip2 As String = Nothing, secondTip6 As String = Nothing
        With TitleColumns.MainBar
            NextString(firstTip1)
            NextString(secondTip1)
            NextString(firstTip2)
            NextString(secondTip2)
            NextString(firstTip3)
            NextString(secondTip3)
            NextString(firstTip4)
            NextString(secondTip4)
            NextString(firstTip5)
            NextString(secondTip5)
            NextString(firstTip6)
            NextString(secondTip6)
            NextString(.Button1.Text)
            NextString(.Button2.Text)
            NextString(.Button3.Text)
            NextString(.Button4.Text)
            ' The other set is read but discarded. Switching sets later needs this routine to run
            ' again.
            If PreviewState.UseFirstSet Then
                .Tip1 = firstTip1
                .Tip2 = firstTip2
                .Tip3 = firstTip3
                .Tip4 = firstTip4
                .Tip5 = firstTip5
                .Tip6 = firstTip6
            End If
            If Not PreviewState.UseFirstSet Then
                .Tip1 = secondTip1
                .Tip2 = secondTip2
                .Tip3 = secondTip3
                .Tip4 = secondTip4
                .Tip5 = secondTip5
                .Tip6 = secondTip6
            End If
        End With
    End Sub

    Friend Sub Dispose()
    End Sub

    ''' <summary>
    ''' The main menu consumes strings from the section, while the zoom and page submenus get
    ''' generated number labels, so they consume none.
    ''' </summary>
    Friend Sub LocalizePageWindow(ByVal section As Integer)
        LoadSection(section)
        Dim i As Integer
        Dim number As String
        Dim menu As MenuItem
        With MainHost.Main
            LocalizeMainMenu(.MainMenu1)
            .TitleLabel.Text = TextFormatter.FormatMessage(.TitleLabel.Text, "Teacher Player", False)
            menu = .ZoomMenu
            For i = 0 To menu.MenuItems.Count - 1
                ' Zoom item i shows i*10, left-padded by two spaces per missing digit up to three.
                ' Example: i=5 gives "50", Space((3-2)*2) adds 2 spaces, so the text is "  50";
                ' i=0 gives 4 spaces and "0".
                number = (i * 10).ToString()
                menu.MenuItems(i).Text = Space((3 - number.Length) * 2) & number
            Next
            menu = .PageMenu
            For i = 0 To menu.MenuItems.Count - 1
                ' Page item i shows i+1, padded to two digits. Example: "3" gets 2 leading spaces,
                ' while "10" gets none.
                number = (i + 1).ToString()
                menu.MenuItems(i).Text = Space((2 - number.Length) * 2) & number
            Next
        End With
    End Sub

    ''' <summary>
    ''' Decodes one resource string block of a resource file into CurrentStrings and resets the
    ''' cursor. Unlike LoadSection, it checks no signature of its own: LoadResourceFile has already
    ''' verified the whole file. ReadResourceTable must have run first for positions and lengths.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining Or MethodImplOptions.NoOptimization)>
    Friend Sub LoadResourceStrings(ByVal index As Integer)
        Dim offset As Integer
        Dim buffer() As Byte
        Dim encryptedLength, count As Integer
        Dim encoding As UnicodeEncoding
        SeekResource(index)
        encryptedLength = ResourceLengths(index)
        Dim decrypted() As Byte
        Dim plainLength As Integer = SeedTable(index)
        Dim i, size, stringCount As Integer
        Dim total As Integer = encryptedLength
        buffer = New Byte(total - 1) {}
        count = DataStream.Read(buffer, 0, total)
        If count < total Then
            Err.Raise(1007)
        End If
        decrypted = New Byte(plainLength - 1) {}
        Decrypt(buffer, DesKey, DesIV, decrypted)
        offset = 0
        ' The plaintext layout matches a string section: an Int32 count, then for each string an
        ' Int32 byte size followed by that many UTF-16 little-endian bytes.
        stringCount = BitConverter.ToInt32(decrypted, offset)
        offset += 4
        CurrentStrings = New String(stringCount - 1) {}
        StringIndex = -1
        encoding = New UnicodeEncoding()
        For i = 0 To stringCount - 1
            size = BitConverter.ToInt32(decrypted, offset)
            offset += 4
            ' A size of 0 yields an empty string and advances no payload bytes.
            If size = 0 Then
                CurrentStrings(i) = ""
            Else
                CurrentStrings(i) = New String(encoding.GetChars(decrypted, offset, size))
                offset += size
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads one button caption and one tooltip.
    ''' </summary>
    Friend Sub LocalizeExtraToolBar(ByVal section As Integer)
        LoadSection(section)
        With DisplayConfig.ExtraBar
            NextString(.Button1.Text)
            NextString(.Tip1)
        End With
    End Sub

    ''' <summary>
    ''' Reads 18 strings: the title, three navigation button captions and the texts for the viewer's
    ''' pages.
    ''' </summary>
    Friend Sub LocalizePageViewer(ByVal section As Integer)
        LoadSection(section)
        With ElapsedSeconds.PageViewer
            NextString(.Text)
            NextString(.PreviousButton.Text)
            NextString(.NextButton.Text)
            NextString(.CancelButton.Text)
            NextString(.PageTextI)
            NextString(.Page1Text)
            NextString(.PageTextU)
            NextString(.Page2AltText)
            NextString(.PageTextC)
            NextString(.PageTextA)
            NextString(.Page4Text)
            NextString(.Page5Text)
            NextString(.Page5AltText)
            NextString(.Page6Text)
            NextString(.Page7Text)
            NextString(.PageTextK)
            NextString(.PageTextJ)
            NextString(.PageTextN)
        End With
    End Sub

    ''' <summary>
    ''' Walks the menu's items, giving each non-separator item the next string. Parent items recurse
    ''' through LocalizeMenuItem, so its skipped submenu indices also apply here.
    ''' </summary>
    Friend Sub LocalizeContextMenu(ByVal menu As ContextMenu)
        Dim i As Integer
        Dim text As String = Nothing
        Dim item As MenuItem
        For i = 0 To menu.MenuItems.Count - 1
            item = menu.MenuItems(i)
            ' Separators keep their "-" and consume no string, so the data lists only real
            ' captions.
            If item.Text <> "-" Then
                NextString(text)
                ' A "-" read from the data ends the walk early. The remaining items keep their
                ' current text, and no more strings are consumed for this menu.
                If text = "-" Then
                    Exit Sub
                End If
                item.Text = text
                If item.IsParent Then
                    LocalizeMenuItem(item)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Clears and drops the second key so LoadSecondKey builds it again next time. Calling this
    ''' when no key exists does nothing.
    ''' </summary>
    Friend Sub ReleaseSecondKey()
        If SecondSignature.Rsa IsNot Nothing Then
            SecondSignature.Rsa.Clear()
            SecondSignature.Rsa = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Reads eight strings. LocalizeSessionWindow reads the same section in the same order.
    ''' </summary>
    Friend Sub LocalizeSessionStore(ByVal section As Integer)
        LoadSection(section)
        With PageCounters.SessionData
            NextString(.SourcePath)
            NextString(.ArchivePath)
            NextString(.ThumbnailPath)
            NextString(.CachePath)
            NextString(.InfoPath)
            NextString(.ExportPath)
            NextString(.BackupPath)
            NextString(.TitleText)
        End With
    End Sub

    ''' <summary>
    ''' Section 1 fills 56 module-level texts in fixed order: general captions, OK, Cancel, Close,
    ''' and the menu captions that LoadLanguage assembles into MenuTexts.Captions for target 1. Many
    ''' window routines reuse these values, so this target must be loaded before them.
    ''' </summary>
    Friend Sub LoadCommonTexts(ByVal section As Integer)
        LoadSection(section)
        NextString(GeneralTexts.AppTitle)
        NextString(WindowTexts.Caption)
        NextString(TemplateStrings.CancelText)
        NextString(ButtonTexts.OkText)
        NextString(CloseTexts.CloseText)
        NextString(ListTexts.ListTitle)
        NextString(LineCounters.InfoText)
        NextString(DialogTexts.NoText)
        NextString(DisplayDefaults.ThemeName)
        NextString(PromptTexts.Prompt)
        NextString(LabelTexts.Label1)
        NextString(RenderFlags.ErrorText)
        NextString(LookupTables.HeaderLabel)
        NextString(WarningTexts.Warning)
        NextString(QuestionTexts.Question)
        NextString(PathTable.FolderText)
        NextString(ViewerSettings.CurrentPath)
        NextString(ToolTexts.ChoiceText)
        NextString(MediaTexts.ChoiceText)
        NextString(DocumentForms.Notice)
        NextString(StatusTexts.MenuCaption1)
        NextString(LineCounters.MenuCaption2)
        NextString(DocumentForms.MenuCaption3)
        NextString(LabelTexts.MenuCaption4)
        NextString(HelpTexts.MenuCaption5)
        NextString(StartupInfo.MenuCaption6)
        NextString(PathTable.MenuCaption7)
        NextString(LoadCounter.MenuCaption11)
        NextString(PageTexts.MenuCaption21)
        NextString(ToolTexts.MenuCaption22)
        NextString(PromptTexts.MenuCaption23)
        NextString(LineCounters.MenuCaption24)
        NextString(ScaleTexts.MenuCaption31)
        NextString(FormHolder.MenuCaption32)
        NextString(ZoomTexts.MenuCaption41)
        NextString(SpeedTexts.MenuCaption42)
        NextString(VolumeTexts.MenuCaption43)
        NextString(PageTexts.MenuCaption44)
        NextString(RepeatTexts.MenuCaption45)
        NextString(MarkTexts.MenuCaption46)
        NextString(MenuTexts.MenuTitle)
        NextString(PageNumberState.PageText)
        NextString(CountTexts.CountText)
        NextString(TimeTexts.TimeText)
        NextString(SizeColumns.SizeText)
        NextString(LanguageSettings.LanguageText)
        NextString(ResourceTables.Text2)
        NextString(TeacherPlayerSettings.LastSessionPath)
        NextString(PageTexts.PageNote)
        NextString(SessionTexts.SessionText)
        NextString(ResourceTables.Text3)
        NextString(ExportTexts.ExportText)
        NextString(ResourceTables.Text4)
        NextString(ZoomTexts.ZoomHint)
        NextString(ImportTexts.ImportText)
        NextString(ButtonTexts.StatusText)
    End Sub

    ''' <summary>
    ''' Reads and decrypts the 40-byte resource table at the current stream position. It yields
    ''' three positions, three encrypted lengths and three plain lengths. No signature is checked
    ''' here because LoadResourceFile verified the whole file first.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining Or MethodImplOptions.NoOptimization)>
    Friend Sub ReadResourceTable()
        Dim offset As Integer
        Dim buffer() As Byte
        Dim count As Integer
        buffer = New Byte(IndexBlockLength - 1) {}
        count = DataStream.Read(buffer, 0, IndexBlockLength)
        If count < IndexBlockLength Then
            Err.Raise(1007)
        End If
        ' Sized 36 bytes: nine Int32 values after the DES padding has been removed.
        Dim decrypted(IndexDataLength - 1) As Byte
        Decrypt(buffer, DesKey, DesIV, decrypted)
        offset = 0
        Dim i As Integer
        For i = 0 To 2
            ResourcePositions(i) = BitConverter.ToInt32(decrypted, offset)
            offset += 4
        Next
        For i = 0 To 2
            ResourceLengths(i) = BitConverter.ToInt32(decrypted, offset)
            offset += 4
        Next
        For i = 0 To 2
            SeedTable(i) = BitConverter.ToInt32(decrypted, offset)
            offset += 4
        Next
    End Sub

    ''' <summary>
    ''' Reads eight options (the fifth is then blanked) and eight texts. Info is copied from a value
    ''' set by LoadCommonTexts.
    ''' </summary>
    Friend Sub LocalizeLineWindow(ByVal section As Integer)
        LoadSection(section)
        With LineCounters.LineForm
            NextString(.Text)
            ReadStringArray(8, .Options)
            .Options(4) = ""
            NextString(.Text1)
            NextString(.Text2)
            NextString(.Text3)
            NextString(.Text4)
            NextString(.Text5)
            NextString(.Text6)
            NextString(.Text7)
            NextString(.Text8)
            ' Copies the common info text, so this window depends on target 1 having been loaded.
            .Info = LineCounters.InfoText
        End With
        With LineCounters.LineForm
            .OkButton.Text = ButtonTexts.OkText
            .CancelButton.Text = TemplateStrings.CancelText
        End With
    End Sub

    ''' <summary>
    ''' Advances the cursor and returns the next string of the current section. Reading past the end
    ''' raises an index error, which the active loader's handler catches.
    ''' </summary>
    Friend Sub NextString(ByRef value As String)
        StringIndex += 1
        value = CurrentStrings(StringIndex)
    End Sub

    ''' <summary>
    ''' Reads the signed section table at the current position, which must be SectionTableOffset.
    ''' After verification it decrypts 63 positions, 63 stored lengths and 63 plain lengths.
    ''' LoadSection and LoadImageTable depend on these arrays.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining Or MethodImplOptions.NoOptimization)>
    Friend Sub ReadSectionTable()
        Dim offset As Integer
        Dim buffer() As Byte
        Dim count As Integer
        ' 888 bytes = 128-byte signature + 760 encrypted bytes.
        buffer = New Byte(887) {}
        count = DataStream.Read(buffer, 0, 888)
        If count < 888 Then
            Err.Raise(1007)
        End If
        VerifySignature(1, buffer, 128, SectionTableDataLength)
        Dim decrypted() As Byte
        Dim encrypted(SectionTableDataLength - 1) As Byte
        Array.Copy(buffer, 128, encrypted, 0, SectionTableDataLength)
        decrypted = New Byte(SectionTableLength - 1) {}
        Decrypt(encrypted, DesKey, DesIV, decrypted)
        offset = 0
        Dim i As Integer
        For i = 0 To LastSection
            SectionPositions(i) = BitConverter.ToInt32(decrypted, offset)
            offset += 4
        Next
        For i = 0 To LastSection
            SectionSignedLengths(i) = BitConverter.ToInt32(decrypted, offset)
            offset += 4
        Next
        For i = 0 To LastSection
            SectionLengths(i) = BitConverter.ToInt32(decrypted, offset)
            offset += 4
        Next
    End Sub

    ''' <summary>
    ''' Reads an unsigned 8-byte DES key and 8-byte IV from the current position. This form is used
    ''' in resource files, where a single signature covers the whole file.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining Or MethodImplOptions.NoOptimization)>
    Friend Sub ReadKeys()
        Dim count As Integer
        DesKey = New Byte(7) {}
        count = DataStream.Read(DesKey, 0, 8)
        If count < 8 Then
            Err.Raise(1007)
        End If
        DesIV = New Byte(7) {}
        count = DataStream.Read(DesIV, 0, 8)
        If count < 8 Then
            Err.Raise(1007)
        End If
    End Sub

    ''' <summary>
    ''' Gives each top-level non-separator item the next string and descends into parents. A "-"
    ''' string ends the whole walk and leaves the remaining items unchanged.
    ''' </summary>
    Friend Sub LocalizeMainMenu(ByVal menu As MainMenu)
        Dim i As Integer
        Dim text As String = Nothing
        Dim item As MenuItem
        For i = 0 To menu.MenuItems.Count - 1
            item = menu.MenuItems(i)
            If item.Text <> "-" Then
                NextString(text)
                If text = "-" Then
                    Exit Sub
                End If
                item.Text = text
                If item.IsParent Then
                    LocalizeMenuItem(item)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Creates one Image per table entry from its slice of ImageData and copies the tags alongside.
    ''' ImageCount, ImageOffsets, TableB and ImageData must come from LoadImageTable first.
    ''' </summary>
    Friend Sub LoadImages(ByRef images() As Image, ByRef tags() As Integer)
        Dim stream As MemoryStream
        images = New Image(ImageCount - 1) {}
        tags = New Integer(ImageCount - 1) {}
        Dim i, length As Integer
        For i = 0 To ImageCount - 1
            ' Example: an image with offset 500 and length 1200 is copied from ImageData bytes 500
            ' to 1699 into its own stream.
            length = TableB(i)
            stream = New MemoryStream(length)
            stream.Write(ImageData, ImageOffsets(i), length)
            ' The image is read from the start of its stream, which stays open for the image's life.
            stream.Position = 0
            images(i) = Image.FromStream(stream)
            stream = Nothing
            tags(i) = ImageTags(i)
        Next
    End Sub

    ''' <summary>
    ''' Reads 32 strings: the title, four toolbar captions and the list's messages and status lines.
    ''' The close button uses ListTexts.ListTitle from LoadCommonTexts.
    ''' </summary>
    Friend Sub LocalizePagedList(ByVal section As Integer)
        LoadSection(section)
        With ListForms.PagedList
            NextString(.Text)
            NextString(._selectPageButton.Text)
            NextString(.ToolBarButton2.Text)
            NextString(.ToolBarButton3.Text)
            NextString(.ToolBarButton4.Text)
            NextString(.SecondaryWarning)
            NextString(.WarningMessage)
            NextString(.CurrentStatus)
            NextString(.SecondaryMessage)
            NextString(.FirstPageLabel)
            NextString(.TitleLine)
            NextString(.ErrorHeading)
            NextString(.HintText)
            NextString(.ErrorDetail)
            NextString(.ActiveItemName)
            NextString(.NoteText)
            NextString(.BodyLine)
            NextString(.PageFooter)
            NextString(.SelectionNote)
            NextString(.DetailTitle)
            NextString(.ErrorMessage)
            NextString(.PrimaryMessage)
            NextString(.StatusLine1)
            NextString(.StatusLine2)
            NextString(.StatusLine3)
            NextString(.StatusLine4)
            NextString(.StatusLine5)
            NextString(.StatusLine6)
            NextString(.StatusLine7)
            NextString(.StatusLine8)
            NextString(.StatusLine9)
            NextString(.StatusLine10)
        End With
        With ListForms.PagedList
            .CloseButton.Text = ListTexts.ListTitle
        End With
    End Sub

    ''' <summary>
    ''' Clears and drops the cached first key. The next verification with key kind 1 rebuilds it
    ''' through LoadFirstKey.
    ''' </summary>
    Friend Sub ReleaseFirstKey()
        If FirstSignature.Rsa IsNot Nothing Then
            FirstSignature.Rsa.Clear()
            FirstSignature.Rsa = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Reads five strings, the last one into a plain field rather than a control.
    ''' </summary>
    Friend Sub LocalizeConfirmForm(ByVal section As Integer)
        LoadSection(section)
        With DocumentForms.ConfirmForm
            NextString(.Text)
            NextString(.StatusLabel.Text)
            NextString(.CancelButton.Text)
            NextString(.ConfirmButton.Text)
            NextString(.SpaceLabel)
        End With
    End Sub

    ''' <summary>
    ''' Reads, verifies and decrypts one string section and makes its strings current, with the
    ''' cursor reset to -1. The section table of the open file must already be loaded. A short read
    ''' or a bad signature raises 1007, and a wrong plain length raises 5005 inside Decrypt.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining Or MethodImplOptions.NoOptimization)>
    Friend Sub LoadSection(ByVal section As Integer)
        Dim offset As Integer
        Dim buffer() As Byte
        Dim encryptedLength, count As Integer
        Dim encoding As UnicodeEncoding
        SeekSection(section)
        ' The stored length includes the 128-byte signature, so 128 is removed to get the
        ' encrypted byte count.
        encryptedLength = SectionSignedLengths(section) - 128
        Dim decrypted(), encrypted() As Byte
        Dim plainLength As Integer = SectionLengths(section)
        Dim i, size, stringCount As Integer
        Dim total As Integer = 128 + encryptedLength
        buffer = New Byte(total - 1) {}
        count = DataStream.Read(buffer, 0, total)
        If count < total Then
            Err.Raise(1007)
        End If
        VerifySignature(1, buffer, 128, encryptedLength)
        encrypted = New Byte(encryptedLength - 1) {}
        Array.Copy(buffer, 128, encrypted, 0, encryptedLength)
        decrypted = New Byte(plainLength - 1) {}
        Decrypt(encrypted, DesKey, DesIV, decrypted)
        offset = 0
        ' Example: plaintext 02000000 04000000 followed by 4 bytes, then 00000000, gives two
        ' strings: a two-character string and an empty one.
        stringCount = BitConverter.ToInt32(decrypted, offset)
        offset += 4
        CurrentStrings = New String(stringCount - 1) {}
        StringIndex = -1
        encoding = New UnicodeEncoding()
        For i = 0 To stringCount - 1
            size = BitConverter.ToInt32(decrypted, offset)
            offset += 4
            If size = 0 Then
                CurrentStrings(i) = ""
            Else
                CurrentStrings(i) = New String(encoding.GetChars(decrypted, offset, size))
                offset += size
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads the 144-byte key block at the current position, which is just after the header. Its 16
    ''' key bytes are verified with the first key before use, then split into DesKey (bytes 128 to
    ''' 135) and DesIV (bytes 136 to 143).
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining Or MethodImplOptions.NoOptimization)>
    Friend Sub ReadSignedKeys()
        Dim buffer() As Byte
        Dim count As Integer
        buffer = New Byte(KeyBlockLength - 1) {}
        count = DataStream.Read(buffer, 0, KeyBlockLength)
        If count < KeyBlockLength Then
            Err.Raise(1007)
        End If
        VerifySignature(1, buffer, 128, KeyMaterialLength)
        DesKey = New Byte(7) {}
        DesIV = New Byte(7) {}
        Array.Copy(buffer, 128, DesKey, 0, 8)
        Array.Copy(buffer, 136, DesIV, 0, 8)
    End Sub

    ''' <summary>
    ''' The menu window's only localized part is its main menu, read from the start of the section.
    ''' </summary>
    Friend Sub LocalizeMenuWindow(ByVal section As Integer)
        LoadSection(section)
        With StateMap.MenuForm
            LocalizeMainMenu(.MainMenu1)
        End With
    End Sub

    ''' <summary>
    ''' Reads 17 labels and button captions in a fixed order.
    ''' </summary>
    Friend Sub LocalizeOptionsToolBar(ByVal section As Integer)
        LoadSection(section)
        With OptionForms.OptionsBar
            NextString(.Label1.Text)
            NextString(.Button1.Text)
            NextString(.Button2.Text)
            NextString(.Label2.Text)
            NextString(.Label3.Text)
            NextString(.Label4.Text)
            NextString(.Label5.Text)
            NextString(.Label6.Text)
            NextString(.Label7.Text)
            NextString(.Button3.Text)
            NextString(.Button4.Text)
            NextString(.Label8.Text)
            NextString(.PrerequisitesButton.Text)
            NextString(.SuggestionsButton.Text)
            NextString(.Button5.Text)
            NextString(.SolutionButton.Text)
            NextString(.ProcedureButton.Text)
        End With
    End Sub

    ''' <summary>
    ''' Gives each non-separator child the next string and recurses into child submenus. A "-"
    ''' string stops this level and every level above it, because each caller also checks for "-".
    ''' </summary>
    Friend Sub LocalizeMenuItem(ByVal menu As MenuItem)
        Dim index As Integer
        Dim i As Integer
        Dim text As String = Nothing
        Dim item As MenuItem
        For i = 0 To menu.MenuItems.Count - 1
            item = menu.MenuItems(i)
            If item.Text <> "-" Then
                NextString(text)
                If text = "-" Then
                    Exit Sub
                End If
                item.Text = text
                If item.IsParent Then
                    ' Submenus at index 13, 15, 16, 17 or 18 get their own caption, but their
                    ' children are not visited and consume no strings.
                    index = item.Index
                    Select Case index
                        Case 13, 15
                        Case Else
                            If index <> 16 AndAlso index <> 17 AndAlso index <> 18 Then
                                LocalizeMenuItem(item)
                            End If
                    End Select
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Shares section 12 with LocalizeMenuWindow, so both menus are read from the same string list.
    ''' </summary>
    Friend Sub LocalizeMenuWindow2(ByVal section As Integer)
        LoadSection(section)
        With MenuForms.MenuWindow2
            LocalizeMainMenu(.MainMenu1)
        End With
    End Sub

    ''' <summary>
    ''' Reads the title and six button captions.
    ''' </summary>
    Friend Sub LocalizeNavigation(ByVal section As Integer)
        LoadSection(section)
        With NavigationHolder.Navigation
            NextString(.Text)
            NextString(.PrerequisitesButton.Text)
            NextString(.SuggestionsButton.Text)
            NextString(.PlainFacilitationButton.Text)
            NextString(.ExplainedFacilitationButton.Text)
            NextString(.SolutionButton.Text)
            NextString(.ProcedureButton.Text)
        End With
    End Sub

    ''' <summary>
    ''' Sets an absolute position in the open stream.
    ''' </summary>
    Friend Sub SeekTo(ByVal position As Integer)
        DataStream.Position = position
    End Sub

    ''' <summary>
    ''' Reads only the title and reuses the common OK and Cancel texts.
    ''' </summary>
    Friend Sub LocalizeColorWindow(ByVal section As Integer)
        LoadSection(section)
        With AboutForms.ColorWindow
            NextString(.Text)
        End With
        With AboutForms.ColorWindow
            .OkButton.Text = ButtonTexts.OkText
            .CancelButton.Text = TemplateStrings.CancelText
        End With
    End Sub

    ''' <summary>
    ''' Reads one tooltip and reuses the shared close text.
    ''' </summary>
    Friend Sub LocalizeRichWindow(ByVal section As Integer)
        LoadSection(section)
        With RichForms.Viewer
            NextString(.Tip1)
        End With
        With RichForms.Viewer
            .CloseButton.Text = CloseTexts.CloseText
        End With
    End Sub

    ''' <summary>
    ''' Opens an embedded resource file and localizes the language chooser from the slot whose
    ''' LanguageIds entry equals language. The whole file is verified with the second key before
    ''' anything else is read. loaded is False if the language has no slot, the read is short or any
    ''' error occurs.
    ''' </summary>
    Friend Sub LoadResourceFile(ByVal resourceName As String, ByVal language As Integer, ByRef loaded As Boolean)
        Dim count As Integer
        Dim found As Boolean
        On Error GoTo L3
        DataStream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(resourceName)
        Reader = New BinaryReader(DataStream)
        Dim buffer() As Byte
        Dim i As Integer
        ' The whole stream is read into memory so a single signature check can cover everything
        ' after the first 128 bytes.
        Dim length As Integer = CInt(DataStream.Length)
        buffer = New Byte(length - 1) {}
        count = DataStream.Read(buffer, 0, length)
        If count <> length Then
            GoTo L1
        End If
        VerifySignature(2, buffer, 128, length - 128)
        ' ReadKeys reads from position 128, and the resource table then starts at 144.
        SeekTo(128)
        ReadKeys()
        SeekTo(KeyBlockLength)
        ReadResourceTable()
        found = False
        ' The loop continues after a match. If the same id appeared twice, the later slot's
        ' strings would be applied last.
        For i = 0 To 2
            If LanguageIds(i) = language Then
                LocalizeLanguageChooser(2, i)
                found = True
            End If
        Next
        ' A language without a slot is treated as a failure, so the caller can try another
        ' language.
        If Not found Then
            GoTo L1
        End If
        Reader.Close()
        Reader = Nothing
        DataStream.Close()
        DataStream = Nothing
        loaded = True
        Exit Sub
L0:
        loaded = False
        Exit Sub
L1:
        PlayerRoutines.CloseReader(DataStream, Reader)
        GoTo L0
L2:
        On Error Resume Next
        PlayerRoutines.CloseReader(DataStream, Reader)
        GoTo L0
L3:
        LineBuffer.Report()
        Resume L2
    End Sub

    ''' <summary>
    ''' Reads the title and one text, and reuses the common OK and Cancel texts.
    ''' </summary>
    Friend Sub LocalizeSearchWindow(ByVal section As Integer)
        LoadSection(section)
        With PageIndexState.SearchWindow
            NextString(.Text)
            NextString(.Text1)
        End With
        With PageIndexState.SearchWindow
            .OkButton.Text = ButtonTexts.OkText
            .CancelButton.Text = TemplateStrings.CancelText
        End With
    End Sub

    ''' <summary>
    ''' Reads six button captions and two labels. The six choice items then repeat three common
    ''' texts, two times each.
    ''' </summary>
    Friend Sub LocalizeViewerToolBar(ByVal section As Integer)
        LoadSection(section)
        With TitleColumns.ViewerBar
            NextString(.Button1.Text)
            NextString(.Button2.Text)
            NextString(.Button3.Text)
            NextString(.Button4.Text)
            NextString(.Button5.Text)
            NextString(.Button6.Text)
            NextString(.Label1.Text)
            NextString(.Label2.Text)
        End With
        With TitleColumns.ViewerBar
            .FirstChoice.Text = ViewerSettings.CurrentPath
            .SecondChoice.Text = ToolTexts.ChoiceText
            .ThirdChoice.Text = MediaTexts.ChoiceText
            .FourthChoice.Text = ViewerSettings.CurrentPath
            .FifthChoice.Text = ToolTexts.ChoiceText
            .SixthChoice.Text = MediaTexts.ChoiceText
        End With
    End Sub

    ''' <summary>
    ''' Decrypts data with DES in the provider's default mode and padding into output, whose length
    ''' the caller sets to the expected plaintext size. A shorter result raises 5005. The key, the
    ''' IV and the cipher object are cleared before returning.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining Or MethodImplOptions.NoOptimization)>
    Friend Sub Decrypt(ByVal data() As Byte, ByVal key() As Byte, ByVal iv() As Byte, ByRef output() As Byte)
        Dim count As Integer
        Dim input As MemoryStream
        Dim des As SymmetricAlgorithm
        input = New MemoryStream()
        input.Write(data, 0, data.Length)
        des = New DESCryptoServiceProvider()
        Dim length As Integer
        Dim decryptor As CryptoStream
        With des
            ' DES works on 64-bit (8-byte) blocks, which is why stored lengths are multiples of 8,
            ' such as 760 and 40.
            .BlockSize = 64
            .Key = key
            .IV = iv
        End With
        decryptor = New CryptoStream(input, des.CreateDecryptor(), CryptoStreamMode.Read)
        length = output.Length
        input.Position = 0
        ' A single Read asks for exactly the expected plain length. If the data decrypts to fewer
        ' bytes, count falls short and error 5005 is raised.
        count = decryptor.Read(output, 0, length)
        If count <> length Then
            Err.Raise(5005)
        End If
        decryptor.Clear()
        decryptor = Nothing
        des.Clear()
        des = Nothing
        input.Close()
        input = Nothing
    End Sub

    ''' <summary>
    ''' Reloads the language chooser for the language picked in it. It tries, in order: the language
    ''' file on disk, the built-in resource for LCID 9, then the separate resource file with the
    ''' picked language and then with 9. If everything fails, it shows a fatal message and
    ''' terminates.
    ''' </summary>
    Friend Sub ReloadLanguage()
        Dim loaded As Boolean
        Dim filePath As String = Nothing
        Dim language As Integer
        language = Unused.LanguageWindow.SelectedLanguage
        LanguageFiles.GetFilePath(language, filePath)
        If File.Exists(filePath) Then
            LoadLanguageFile(2, filePath, 0, 7, loaded)
            If loaded Then
                Exit Sub
            End If
        End If
        Dim message As String, resourceName As String = Nothing
        If language = 9 Then
            StreamHelper.GetResourceName(9, resourceName)
            If resourceName.Length > 0 Then
                LoadLanguageFile(1, resourceName, 0, 7, loaded)
                If loaded Then
                    Exit Sub
                End If
            End If
        End If
        ' The resource file is located by name. An empty result skips both resource attempts and
        ' goes straight to the fatal message.
        FileFinder.Find("StringheFormLingua.dat", resourceName)
        If resourceName.Length > 0 Then
            LoadResourceFile(resourceName, Unused.LanguageWindow.SelectedLanguage, loaded)
            If loaded Then
                Exit Sub
            End If
            ' Second try with id 9, used when the picked language has no slot in the resource
            ' file.
            LoadResourceFile(resourceName, 9, loaded)
            If loaded Then
                Exit Sub
            End If
        End If
        ' The same three-language fatal text as LoadLanguage, shown before terminating.
        message = "English. The program has been damaged. Therefore the program will be aborted." & vbCrLf
        message &= "Français. Le programme a été alteré. Le program sera terminé." & vbCrLf
        message &= "Italiano. Questo programma è stato danneggiato, per cui verrà interrotto."
        MsgBox(message, MsgBoxStyle.Critical)
        Shutdown.Terminate()
    End Sub

    ''' <summary>
    ''' Both titles are always read to keep the cursor aligned. The mode picks one, and a mode other
    ''' than 1 or 2 leaves the window title unchanged.
    ''' </summary>
    Friend Sub LocalizeListWindow(ByVal section As Integer)
        LoadSection(section)
        Dim modeTwoTitle As String = Nothing, modeOneTitle As String = Nothing
        With ListTexts.ListForm
            NextString(modeOneTitle)
            NextString(modeTwoTitle)
            If .Mode = 1 Then
                .Text = modeOneTitle
            End If
            If .Mode = 2 Then
                .Text = modeTwoTitle
            End If
            NextString(.Text1)
        End With
        With ListTexts.ListForm
            .OkButton.Text = ButtonTexts.OkText
            .CancelButton.Text = TemplateStrings.CancelText
        End With
    End Sub

    ''' <summary>
    ''' Reads eight strings in the same order as LocalizeSessionStore, from the same section.
    ''' </summary>
    Friend Sub LocalizeSessionWindow(ByVal section As Integer)
        LoadSection(section)
        With RegionPainter.SessionWindow
            NextString(.SourcePath)
            NextString(.ArchivePath)
            NextString(.ThumbnailPath)
            NextString(.CachePath)
            NextString(.InfoPath)
            NextString(.ExportPath)
            NextString(.BackupPath)
            NextString(.TitleText)
        End With
    End Sub

    ''' <summary>
    ''' Reads 26 strings for tabs, groups and controls. The six choice items repeat three common
    ''' texts, two times each, and OK and Cancel use the common texts.
    ''' </summary>
    Friend Sub LocalizePreferences(ByVal section As Integer)
        LoadSection(section)
        With IconColumns.PreferencesForm
            NextString(.Text)
            NextString(.Tab1.Text)
            NextString(.Radio1.Text)
            NextString(.Radio2.Text)
            NextString(.Tab2.Text)
            NextString(.Group1.Text)
            NextString(.Label1.Text)
            NextString(.Label2.Text)
            NextString(.Tab3.Text)
            NextString(.Group2.Text)
            NextString(.Tab4.Text)
            NextString(.Group3.Text)
            NextString(.Text1)
            NextString(.Text2)
            NextString(.Tab5.Text)
            NextString(.Group4.Text)
            NextString(.Group5.Text)
            NextString(.Check1.Text)
            NextString(.Check2.Text)
            NextString(.Check3.Text)
            NextString(.Label3.Text)
            NextString(.Tab6.Text)
            NextString(.Group6.Text)
            NextString(.Group7.Text)
            NextString(.Check4.Text)
            NextString(.Check5.Text)
        End With
        With IconColumns.PreferencesForm
            .FirstChoice.Text = ViewerSettings.CurrentPath
            .SecondChoice.Text = ToolTexts.ChoiceText
            .ThirdChoice.Text = MediaTexts.ChoiceText
            .FourthChoice.Text = ViewerSettings.CurrentPath
            .FifthChoice.Text = ToolTexts.ChoiceText
            .SixthChoice.Text = MediaTexts.ChoiceText
        End With
        With IconColumns.PreferencesForm
            .OkButton.Text = ButtonTexts.OkText
            .CancelButton.Text = TemplateStrings.CancelText
        End With
    End Sub

    ''' <summary>
    ''' Reads fifteen button captions, then the button menu's items, then two tooltips. The number
    ''' of strings the context menu consumes depends on its items, and that moves where the tooltips
    ''' are read.
    ''' </summary>
    Friend Sub LocalizeZoomToolBar(ByVal section As Integer)
        LoadSection(section)
        With ZoomForms.ZoomBar
            NextString(.Button1.Text)
            NextString(.Button2.Text)
            NextString(.Button3.Text)
            NextString(.Button4.Text)
            NextString(.Button5.Text)
            NextString(.Button6.Text)
            NextString(.Button7.Text)
            NextString(.Button8.Text)
            NextString(.Button9.Text)
            NextString(.Button10.Text)
            NextString(.Button11.Text)
            NextString(.Button12.Text)
            NextString(.Button13.Text)
            NextString(.Button14.Text)
            NextString(.Button15.Text)
            ' Separators and skipped submenus consume no strings, so the menu's structure must
            ' match the data for the two tooltips after it to line up.
            LocalizeContextMenu(.ButtonMenu)
            NextString(.Tip1)
            NextString(.Tip2)
        End With
    End Sub

End Class
