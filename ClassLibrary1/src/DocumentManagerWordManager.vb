' Drives a late-bound Word instance started in the constructor, holding one open document in oDoc
' and a counter for bookmarks named "BM" plus digits. OpenDocument closes the previous document
' and deletes its RTF copy. It then opens the new file, writes an RTF copy beside it and raises
' BookMarkNo to the highest existing BM number, so that BookMarkAdd and LatestBookMark hand out
' unused numbers. Other members select text or bookmarks, save, quit Word or look up an Office
' ProgID in the registry. Members that use oDoc depend on OpenDocument having succeeded first.
Imports Microsoft.Win32

Public Class DocumentManagerWordManager
    Dim oWord As Object
    Dim oDoc As Object
    Dim LastBM As String
    ''' <summary>
    ''' Highest bookmark number issued or found; BookMarkAdd and LatestBookMark both increment it
    ''' before use, so each call consumes a number.
    ''' </summary>
    Dim BookMarkNo As Integer
    Dim CurrentDoc As String
    Dim CurrentLocation As String


    Function OpenDocument(ByVal Location As String) As Boolean
        Dim oBookMark As Object
        Dim counter As String
        Dim PathParts() As String

        Try
            Dim NewLocation As String

            ' On the first call oDoc is Nothing, so this line throws and the empty Catch skips the
            ' rest of the block, including the RTF deletion and the counter reset.
            oDoc.Close(True)
            oWord.Visible = False

            ' Drops the last three characters of the open document's path and appends "rtf", so
            ' "Plan.doc" becomes "Plan.rtf". This assumes a three-letter extension.
            NewLocation = CurrentLocation.Substring(0, CurrentLocation.Length - 3)
            NewLocation = NewLocation & "rtf"
            If IO.File.Exists(NewLocation) Then IO.File.Delete(NewLocation)
            BookMarkNo = 0
        Catch
        End Try


        Try
            oDoc = oWord.Documents.Open(Location)
            OpenDocument = True
            Dim ArcheivedDoc As String

            ' The same three-character trim applies here, so "C:\a\Plan.doc" gets the archive
            ' "C:\a\Plan.rtf".
            ArcheivedDoc = Location.Substring(0, Location.Length - 3)
            ArcheivedDoc = ArcheivedDoc & "rtf"

            oDoc.SaveAs(ArcheivedDoc, Word.WdSaveFormat.wdFormatRTF)

            ' Saving back under the original path after the RTF SaveAs points oDoc at the .doc
            ' file again, so later Save calls write the .doc rather than the RTF copy.
            oDoc.SaveAs(Location, Word.WdSaveFormat.wdFormatDocument)
            For Each oBookMark In oDoc.Bookmarks
                If oBookMark.Name.StartsWith("BM") Then
                    ' "BM12" yields "12", so bookmarks BM3 and BM12 leave BookMarkNo at 12. A name
                    ' such as "BMx" makes Convert.ToInt32 throw, and the Catch below re-raises
                    ' that error.
                    LastBM = (oBookMark.Name.Substring(2, oBookMark.Name.Length - 2))
                    counter = Convert.ToInt32(LastBM)
                    If counter > BookMarkNo Then BookMarkNo = counter
                End If
            Next
            PathParts = Location.Split("\")
            CurrentDoc = PathParts(PathParts.Length - 1)
            CurrentLocation = Location
            oWord.Visible = False

        Catch
            ' The COM error text is matched to turn a lost Word process into error 52000; any
            ' other error is re-raised with its details unchanged.
            If Err.Description = "The RPC server is unavailable." Then
                Err.Raise(52000, , "Word has been closed")
            Else
                Err.Raise(Err.Number, Err.Source, Err.Description, Err.HelpFile, Err.HelpContext)
            End If
        End Try

        'used to locate all bookmarks
        'and reset counter to the last bookmark.

    End Function
    Function Clear_BookMarks() As Boolean
        Dim fsiFSinfo As System.IO.FileSystemInfo
        Dim directoryInfo As System.IO.DirectoryInfo = New System.IO.DirectoryInfo("C:\\Documents and Settings\\User.WORKSTATION\\My Documents\\Planning Board")
        Dim oBookMark As Object
        ' Each matching file replaces oDoc and is closed once saved, so afterwards oDoc is the last
        ' file processed.
        For Each fsiFSinfo In directoryInfo.GetFiles("*.Doc")
            oDoc = oWord.Documents.Open(fsiFSinfo.FullName)

            'search through all book marks and delete
            For Each oBookMark In oDoc.Bookmarks
                oBookMark.delete()
            Next

            'save document
            oDoc.save()
            oDoc.Close(False)
        Next
    End Function
    Function CreateBookMark(ByVal BookMark As String) As Boolean
        CreateBookMark = True

    End Function

    Sub New()
        oWord = CreateObject("Word.Application")


    End Sub
    ReadOnly Property LatestBookMark()
        Get
            ' Each read advances the counter, so two reads after BM12 return 13 and then 14.
            BookMarkNo = BookMarkNo + 1
            LatestBookMark = BookMarkNo
        End Get
    End Property
    Property CurrentDocument() As String
        Get
            Return Me.CurrentDoc
        End Get
        Set(ByVal Document As String)
            CurrentDoc = Document
        End Set
    End Property

    Function BookMarkAdd() As String

        BookMarkNo = BookMarkNo + 1
        ' With BookMarkNo at 12, this adds and returns "BM13".
        BookMarkAdd = "BM" & BookMarkNo.ToString()
        oDoc.Bookmarks.Add(BookMarkAdd)
    End Function
    Sub MakeVisible()
    End Sub

    Function GetSelectedRange(ByVal SelectedText As String) As String
        Dim FoundInt As Integer
        Dim oRange As Object
        Dim oSel As Object
        Dim FindObj As Object
        FindObj = oDoc.Range.Find
        FindObj.Highlight = 1
        oRange = oWord.ActiveDocument.Content
        FindObj.Execute(SelectedText)
        oWord.ActiveDocument.Content.Find.Text = SelectedText
        oWord.ActiveDocument.Content.Find.Forward = True

        ' On a match, Find.Execute narrows oRange to the found text, so selecting it and reading
        ' Text gives the match. If nothing is found, the function returns Nothing.
        oRange.Find.Execute(SelectedText)
        oSel = oWord.Selection
        FoundInt = oSel.Start

        If oRange.Find.Found Then
            oRange.Select()
            GetSelectedRange = oRange.Text
        End If

    End Function

    Function Save() As Boolean

        oDoc.Save()
        Save = True

    End Function


    Function FindBookMark(ByVal CurrentBookMark As String, ByRef FoundInt As Integer) As String
        Dim oBookMark As Object
        If Not oDoc Is Nothing Then
            Try
                ' The loop does not stop at a match. With no matching name, it returns Nothing and
                ' leaves FoundInt unchanged.
                For Each oBookMark In oDoc.Bookmarks
                    If oBookMark.Name = CurrentBookMark Then
                        oBookMark.Select()
                        FindBookMark = oBookMark.range.text
                        FoundInt = oBookMark.start
                    End If
                Next
            Catch
                Err.Raise(Err.Number, "", Err.Description)
            End Try
        End If
    End Function
    Function CloseWord() As Boolean
        Try
            oWord.Quit()
        Catch
            CloseWord = False
            Err.Raise(Err.Number, "", Err.Description)
        End Try

        ' Reached only when Quit succeeds, because a failure raises an error in the Catch.
        Return True
    End Function
    Function isInstalled(ByVal App As MSApplications)
        Dim RegistryCM As RegistryKey
        Dim RegistryApp As RegistryKey
        Dim MSString As String = "Word.Application"

        Select Case App
            Case MSApplications.ACCESS
                MSString = "Access.Application"
            Case MSApplications.EXCEL
                MSString = "Excel.Application"
            Case MSApplications.WORD
                MSString = "Word.Application"
        End Select

        RegistryCM = Registry.ClassesRoot
        ' The application counts as installed when its ProgID key exists under HKEY_CLASSES_ROOT;
        ' the key is opened only for this test and closed again.
        RegistryApp = RegistryCM.OpenSubKey(MSString)
        If RegistryApp Is Nothing Then
            isInstalled = False
        Else
            isInstalled = True
            RegistryApp.Close()

        End If
    End Function
    Enum MSApplications
        WORD
        ACCESS
        EXCEL
    End Enum

End Class
