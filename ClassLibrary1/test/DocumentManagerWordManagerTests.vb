Imports System.IO
Imports Microsoft.Win32
Imports Xunit

' Drives DocumentManagerWordManager on documents made here, in a folder of their own that is
' also the current folder (Clear_BookMarks looks below it under MONO_IOMAP=all).
Public Class DocumentManagerWordManagerTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets a fresh randomly named folder under the temp path, so documents from
    ''' different tests never share a folder.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' Saved before the constructor changes the current folder, so that Dispose can put it back.
    ''' </summary>
    Private ReadOnly OldFolder As String = Directory.GetCurrentDirectory()

    Public Sub New()
        Directory.CreateDirectory(Folder)
        Directory.SetCurrentDirectory(Folder)
    End Sub

    ''' <summary>
    ''' The current folder is restored before the recursive delete, so the folder being deleted is
    ''' not the current one; the delete also removes subfolders such as docs.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.SetCurrentDirectory(OldFolder)
        Directory.Delete(Folder, True)
    End Sub

    ' Writes a document and bookmarks the given pieces of its text through Word.
    Private Function MakeDocument(ByVal Name As String, ByVal Text As String, ParamArray Marks() As String) As String
        ' Name may include a subfolder, as in "docs\plan.doc", and that subfolder must already
        ' exist before the text is written.
        Dim Location As String = Folder & "\" & Name
        File.WriteAllText(Location, Text)
        Dim oWord As Object = CreateObject("Word.Application")
        Dim oDoc As Object = oWord.Documents.Open(Location)
        For Each Mark As String In Marks
            Dim Piece As Object = oDoc.Content
            ' Each mark is written as "name=text", so "BM3=alpha" finds "alpha" and bookmarks it
            ' as BM3; a mark without "=" would make index 1 throw.
            Piece.Find.Execute(Mark.Split("="c)(1))
            ' The found text becomes the selection, and Bookmarks.Add with no range bookmarks that
            ' selection.
            Piece.Select()
            oDoc.Bookmarks.Add(Mark.Split("="c)(0))
        Next
        oDoc.Save()
        Return Location
    End Function

    ''' <summary>
    ''' Returns the document's bookmark names joined by single spaces, or "" when it has none.
    ''' </summary>
    Private Function BookmarkNames(ByVal Location As String) As String
        Dim oDoc As Object = CreateObject("Word.Application").Documents.Open(Location)
        Dim Names As String = ""
        For Each Mark As Object In oDoc.Bookmarks
            Names &= Mark.Name & " "
        Next
        Return Names.Trim()
    End Function

    <Fact>
    Public Sub OpenDocumentWritesTheRtfCopyAndContinuesTheBookmarkNumbers()
        Directory.CreateDirectory(Path.Combine(Folder, "docs"))
        ' The test expects numbering to continue from the highest BM number (7), with the
        ' non-numbered mark Note ignored.
        Dim Location As String = MakeDocument("docs\plan.doc", "alpha beta gamma", "BM3=alpha", "BM7=gamma", "Note=beta")
        Dim Manager As New DocumentManagerWordManager()

        Assert.True(Manager.OpenDocument(Location))

        Assert.Equal("plan.doc", Manager.CurrentDocument)
        ' The RTF copy is expected beside the document, with the same base name.
        Assert.StartsWith("{\rtf1", File.ReadAllText(Path.Combine(Folder, "docs", "plan.rtf")))
        Assert.Equal("BM8", Manager.BookMarkAdd())
        ' After BM8 is handed out, LatestBookMark is expected to be 9, the number the following
        ' add uses.
        Assert.Equal(9, Manager.LatestBookMark)
        Assert.Equal("BM10", Manager.BookMarkAdd())

        ' Opening the next document deletes the RTF copy of the one before.
        Manager.OpenDocument(MakeDocument("next.doc", "delta"))
        Assert.False(File.Exists(Path.Combine(Folder, "docs", "plan.rtf")))
    End Sub

    <Fact>
    Public Sub ABookmarkOnTheSelectedTextSurvivesSaveAndOpen()
        ' "first line" is 10 characters, vbLf is 1 and "the " is 4, so "chosen words" starts at
        ' offset 15.
        Dim Location As String = MakeDocument("plan.doc", "first line" & vbLf & "the chosen words here")
        Dim Manager As New DocumentManagerWordManager()
        Manager.OpenDocument(Location)

        Assert.Equal("chosen words", Manager.GetSelectedRange("chosen words"))
        Dim Mark As String = Manager.BookMarkAdd()
        Assert.True(Manager.Save())
        Manager.OpenDocument(Location)

        Dim FoundAt As Integer
        Assert.Equal("BM1", Mark)
        Assert.Equal("chosen words", Manager.FindBookMark(Mark, FoundAt))
        Assert.Equal(15, FoundAt)
        ' A literal passes a temporary to the ByRef position argument; an unknown bookmark is
        ' expected to give Nothing.
        Assert.Null(Manager.FindBookMark("BM2", 0))
    End Sub

    <Fact>
    Public Sub ClearBookMarksEmptiesTheDocFilesOfItsFolder()
        ' Forward slashes are used here while MakeDocument gets backslashes for the same place.
        Directory.CreateDirectory("C:/Documents and Settings/User.WORKSTATION/My Documents/Planning Board")
        Dim Location As String = MakeDocument("C:\Documents and Settings\User.WORKSTATION\My Documents\Planning Board\one.Doc", "one two", "BM1=one", "BM2=two")
        Dim Other As String = MakeDocument("other.Doc", "three", "BM1=three")

        Dim Manager As New DocumentManagerWordManager()
        Manager.Clear_BookMarks()

        Assert.Equal("", BookmarkNames(Location))
        ' The document outside that fixed folder must keep its bookmark.
        Assert.Equal("BM1", BookmarkNames(Other))
    End Sub

    <Fact>
    Public Sub IsInstalledLooksForTheProgIdKey()
        Dim Manager As New DocumentManagerWordManager()
        ' Only the presence of the ProgID key under HKEY_CLASSES_ROOT is simulated; Finally
        ' removes it even when the assertion fails, so the False check sees it absent.
        Registry.ClassesRoot.CreateSubKey("Word.Application").Close()
        Try
            Assert.True(Manager.isInstalled(DocumentManagerWordManager.MSApplications.WORD))
        Finally
            Registry.ClassesRoot.DeleteSubKeyTree("Word.Application")
        End Try
        Assert.False(Manager.isInstalled(DocumentManagerWordManager.MSApplications.WORD))
    End Sub

    <Fact>
    Public Sub OpeningFailsOnAClosedWordAndOnAMissingFile()
        Dim Location As String = MakeDocument("plan.doc", "text")
        Dim Manager As New DocumentManagerWordManager()

        ' Record.Exception returns the thrown exception instead of failing the test.
        Dim Missing As Exception = Record.Exception(Function() Manager.OpenDocument(Folder & "\none.doc"))
        Assert.Contains("none.doc", Missing.Message)

        Assert.True(Manager.CloseWord())
        Dim Closed As Exception = Record.Exception(Function() Manager.OpenDocument(Location))
        Assert.Equal("Word has been closed", Closed.Message)
        ' The VB Err object is expected to still carry the raised error number after the exception
        ' is caught.
        Assert.Equal(52000, Err.Number)
    End Sub
End Class
