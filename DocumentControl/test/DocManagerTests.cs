/*
 * Drives the DocManager main window through a Session object that each test disposes at the end of
 * its using block. A test selects tree nodes by slash-separated label paths. It then picks menu
 * items, popup items or toolbar buttons by index, passing scripted answers for the dialogs they
 * raise. Afterwards it checks the tree, the rich text box, the messages seen, and the store read
 * back as text through Saved or as XML through Xml. Sessions built with false call Start
 * themselves; the others are already running when the test body begins.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace DocumentControl.Tests
{
	/// <summary>
	/// One test for each thing the main window does, then the error paths it checks for.
	/// </summary>
	public class DocManagerTests
	{
		[Fact]
		public void StartShowsTheTrialAndTheBooksAndCountsTheUse()
		{
			using (Session s = new Session())
			{
				// No Start call is made here, yet the trial message has already been seen and the
				// saved use count reads 441.
				Assert.Equal(new[] { "This is a trial version." }, s.Seen);
				Assert.NotNull(s.Node("All Books/Plans/Roads/Bridge"));
				Assert.Contains("v=\"441\"", s.Saved);
			}
		}

		[Fact]
		public void StartOnTheShippedStoreWithALicenceThatDoesNotFitIsATrialThatShowsNoBooksAndCountsTheUse()
		{
			using (Session s = new Session(440, false))
			{
				// The shipped store from the test output folder replaces the local one before
				// Start, with a licence file the test name says does not fit. The tree then ends
				// up empty and the saved count reads 433, not a value near the 440 the session was
				// given.
				File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DocManage.idm"), "DocManage.idm", true);
				File.WriteAllText("DocManager.lic", "12;34;56");
				s.Start();
				Assert.Equal(new[] { "This is a trial version." }, s.Seen);
				Assert.Empty(s.Node("All Books").Nodes);
				Assert.Contains("v=\"433\"", s.Saved);
			}
		}

		[Fact]
		public void StartWithNoStoreShowsAnEmptyTree()
		{
			using (Session s = new Session(440, false))
			{
				// With the store deleted, the window is built and shown directly instead of
				// through Start, and not even the trial notice appears.
				File.Delete("DocManage.idm");
				s.Window = new DocManager();
				s.Do(() => s.Window.Show());
				Assert.Empty(s.Seen);
				Assert.Empty(s.Node("All Books").Nodes);
			}
		}

		[Fact]
		public void StartAtTheExpiredCountSaysSoAndCloses()
		{
			using (Session s = new Session(452))
			{
				// At 452 the expired message replaces the trial one, the window ends disposed, and
				// the saved count is still 452.
				Assert.Equal(new[] { "This trial has expired!" }, s.Seen);
				Assert.True(s.Window.IsDisposed);
				Assert.Contains("v=\"452\"", s.Saved);
			}
		}

		[Fact]
		public void OpenShowsTheDocumentAndTheToolbarSetsTheTitle()
		{
			using (Session s = new Session())
			{
				// Toolbar button 0 opens a document through a file dialog answered with s.Doc. An
				// RTF copy named plan.rtf is then expected in the session folder.
				s.Tool(0, Session.Open(s.Doc));
				Assert.Equal("Roads and bridges of the north", s.Text.Text);
				Assert.True(File.Exists(Path.Combine(s.Folder, "plan.rtf")));
				Assert.Equal("Document Manager - " + s.Doc, s.Window.Text);
			}
		}

		[Fact]
		public void SaveWritesTheWordDocumentAndTheRenamedLabelToTheStore()
		{
			using (Session s = new Session())
			{
				s.Pick("File/Open/Word Doc", Session.Open(s.Doc));
				// Deleting the document after opening it means the existence check after toolbar
				// button 1 proves that the save wrote it again.
				File.Delete(s.Doc);
				s.Tool(1);
				Assert.True(File.Exists(s.Doc));

				s.Select("All Books/Plans");
				// Renaming goes through the tree's label editor. While editing, the edit box is
				// the only TextBox among the tree's child controls, and EndEdit(false) commits the
				// typed text rather than cancelling it.
				s.Tree.SelectedNode.BeginEdit();
				Session.All(s.Tree).OfType<TextBox>().Single().Text = "Travel";
				s.Tree.SelectedNode.EndEdit(false);
				s.Select("All Books/Travel/Roads");
				// The chapter gets an attribute before its rename, so the saved store is checked
				// for the rename of a chapter that has information.
				s.Pick("Add/Information", Session.Type("Owner", "Ann"));
				s.Tree.SelectedNode.BeginEdit();
				Session.All(s.Tree).OfType<TextBox>().Single().Text = "Streets";
				s.Tree.SelectedNode.EndEdit(false);
				s.Pick("File/Save");
				Assert.Contains("BookName=\"Travel\"", s.Saved);
				Assert.Contains("ChapterName=\"Streets\"", s.Saved);
			}
		}

		[Fact]
		public void ExportWritesTheSelectedBookOrChapterAndRefusesAPage()
		{
			using (Session s = new Session())
			{
				s.Select("All Books/Plans");
				// Exporting the book and then the chapter writes Plans.xml and Roads.xml, named
				// after the node labels, into an Exported folder under s.Folder.
				s.Pick("File/Export");
				s.Select("All Books/Plans/Roads");
				s.Pick("File/Export");
				Assert.Contains("<Chapter ChapterName=\"Roads\">", File.ReadAllText(Path.Combine(s.Folder, "Exported", "Plans.xml")));
				Assert.Contains("<Page PageName=\"Bridge\"", File.ReadAllText(Path.Combine(s.Folder, "Exported", "Roads.xml")));

				s.Select("All Books/Plans/Roads/Bridge");
				// A page cannot be exported. The refusal is dismissed with OK and is the last
				// message seen.
				s.Pick("File/Export", Session.Click("OK"));
				Assert.Equal("Please select a Chapter", s.Seen.Last());
			}
		}

		[Fact]
		public void ImportAddsAnExportedBookOrChapterAndRefusesABookIntoABook()
		{
			using (Session s = new Session())
			{
				s.Select("All Books/Plans");
				s.Pick("File/Export");
				s.Select("All Books/Plans/Roads");
				s.Pick("File/Export");
				string exported = Path.Combine(s.Folder, "Exported");

				s.Select("All Books");
				s.Pick("File/Import", Session.Open(Path.Combine(exported, "Plans.xml")));
				// Importing the exported book at the root gives two Plans books, each with its
				// chapter and Bridge page, and two matching Page elements in the XML.
				Assert.Equal(2, s.Node("All Books").Nodes.Cast<TreeNode>().Count(n => n.Text == "Plans" && n.Nodes[0].Nodes[0].Text == "Bridge"));
				Assert.Equal(2, s.Xml.SelectNodes("//Book[@BookName='Plans']/Chapter[@ChapterName='Roads']/Page[@PageNameDelete='BridgeBM1']").Count);

				s.Select("All Books/Plans");
				s.Pick("File/Import", Session.Open(Path.Combine(exported, "Roads.xml")));
				Assert.Equal(2, s.Tree.SelectedNode.Nodes.Cast<TreeNode>().Count(n => n.Text == "Roads"));
				// The count rises from 2 to 3 because the imported Roads chapter brings its own
				// page into the selected Plans book.
				Assert.Equal(3, s.Xml.SelectNodes("//Book[@BookName='Plans']/Chapter[@ChapterName='Roads']/Page[@PageNameDelete='BridgeBM1']").Count);

				// The selection is still the Plans book, so importing a book file into it is
				// refused.
				s.Pick("File/Import", Session.Open(Path.Combine(exported, "Plans.xml")), Session.Click("OK"));
				Assert.Equal("Wrong type to import into", s.Seen.Last());
			}
		}

		[Fact]
		public void ExitClosesTheWindowAndQuitsWord()
		{
			using (Session s = new Session())
			{
				// The window's WordManager field is read before Exit so it can still be checked
				// once the window is gone. A call made after Exit fails with the asserted message.
				ClassLibrary1.DocumentManagerWordManager word = (ClassLibrary1.DocumentManagerWordManager)Session.Field(s.Window, "WordManager");
				s.Pick("File/Exit");
				Assert.True(s.Window.IsDisposed);
				Assert.Equal("Word has been closed", Record.Exception(() => word.OpenDocument(s.Doc)).Message);
			}
		}

		[Fact]
		public void ChangeNameRenamesTheBookAndAChapterWithInformationInTheStore()
		{
			using (Session s = new Session())
			{
				s.Select("All Books/Plans");
				s.Pick("Edit/Change Name", Session.Type("Travel"));
				Assert.NotNull(s.Node("All Books/Travel/Roads"));
				Assert.Contains("BookName=\"Travel\"", s.Saved);

				s.Select("All Books/Travel/Roads");
				s.Pick("Add/Information", Session.Type("Owner", "Ann"));
				// The second rename targets a chapter that carries an added attribute, which is
				// the case the saved store is checked for.
				s.Pick("Edit/Change Name", Session.Type("Streets"));
				Assert.Contains("ChapterName=\"Streets\"", s.Saved);
			}
		}

		[Fact]
		public void DeleteRemovesAPageAChapterAndABookAfterAYes()
		{
			using (Session s = new Session())
			{
				s.Select("All Books/Plans/Roads/Bridge");
				// Each level, page, chapter and book, must vanish from both the tree and the saved
				// store after a Yes answer. The chapter is given an attribute first.
				s.Popup("Delete", Session.Click("Yes"));
				Assert.Null(s.Node("All Books/Plans/Roads/Bridge"));
				Assert.DoesNotContain("Bridge", s.Saved);

				s.Select("All Books/Plans/Roads");
				s.Pick("Add/Information", Session.Type("Owner", "Ann"));
				s.Pick("Edit/Delete", Session.Click("Yes"));
				Assert.Null(s.Node("All Books/Plans/Roads"));
				Assert.DoesNotContain("Roads", s.Saved);

				s.Select("All Books/Plans");
				s.Pick("Edit/Delete", Session.Click("Yes"));
				Assert.Null(s.Node("All Books/Plans"));
				Assert.DoesNotContain("Plans", s.Saved);
			}
		}

		[Fact]
		public void DeleteAnsweredNoDeletesNothing()
		{
			using (Session s = new Session())
			{
				s.Select("All Books/Plans/Roads");
				// Answering No leaves both the tree and the store as they were.
				s.Pick("Edit/Delete", Session.Click("No"));
				Assert.NotNull(s.Node("All Books/Plans/Roads"));
				Assert.Contains("Roads", s.Saved);
			}
		}

		[Fact]
		public void AddBookAddsANamedBookAndNothingOnCancelOrABlankName()
		{
			using (Session s = new Session())
			{
				s.Select("All Books");
				s.Pick("Add/Book", Session.Type("Maps"));
				Assert.NotNull(s.Node("All Books/Maps"));
				Assert.Contains("<Book BookName=\"Maps\"", s.Saved);

				// The store text is kept so that the Cancel and single-space attempts can be shown
				// to save nothing and add no third book beside Plans and Maps.
				string saved = s.Saved;
				s.Select("All Books");
				s.Pick("Add/Book", Session.Click("Cancel"));
				s.Select("All Books");
				s.Pick("Add/Book", Session.Type(" "));
				Assert.Equal(2, s.Node("All Books").Nodes.Count);
				Assert.Equal(saved, s.Saved);
			}
		}

		[Fact]
		public void AddChapterNamesItFromTheSelectedText()
		{
			using (Session s = new Session())
			{
				s.Pick("File/Open/Word Doc", Session.Open(s.Doc));
				s.Select("All Books/Plans");
				s.Text.Select(s.Text.Text.IndexOf("north"), 5);
				// The prompt gets no typed text, and the chapter is named from the five selected
				// characters, "north".
				s.Pick("Add/Chapter", Session.Type());
				Assert.NotNull(s.Node("All Books/Plans/north"));
				Assert.Contains("<Chapter ChapterName=\"north\" />", s.Saved);

				s.Select("All Books");
				s.Pick("Add/Book", Session.Type("Ann's"));
				s.Select("All Books/Ann's");
				s.Pick("Add/Chapter", Session.Type("Ann's Roads"));
				Assert.NotNull(s.Node("All Books/Ann's/Ann's Roads"));
				// The apostrophes are matched with a double-quoted XPath literal, because a
				// single-quoted literal cannot contain them.
				Assert.NotNull(s.Xml.SelectSingleNode("//Book[@BookName=\"Ann's\"]/Chapter[@ChapterName=\"Ann's Roads\"]"));
			}
		}

		[Fact]
		public void AddChapterRefusesAnExistingNameAndIgnoresABlankOne()
		{
			using (Session s = new Session())
			{
				s.Pick("File/Open/Word Doc", Session.Open(s.Doc));
				string saved = s.Saved;
				s.Select("All Books/Plans");
				// Toolbar button 2 adds a chapter. The existing name Roads is refused with an
				// error dismissed by OK, and an empty name adds nothing, so Roads stays the single
				// chapter and the store is unchanged.
				s.Tool(2, Session.Type("Roads"), Session.Click("OK"));
				Assert.Equal("Chapter name error!", s.Seen.Last());
				s.Select("All Books/Plans");
				s.Tool(2, Session.Type(""));
				Assert.Single(s.Node("All Books/Plans").Nodes);
				Assert.Equal(saved, s.Saved);
			}
		}

		[Fact]
		public void AddPageBookmarksTheSelectedText()
		{
			using (Session s = new Session())
			{
				s.Pick("File/Open/Word Doc", Session.Open(s.Doc));
				s.Select("All Books/Plans/Roads");
				s.Text.Select(s.Text.Text.IndexOf("north"), 5);
				s.Pick("Add/Page", Session.Type("Top"));
				// The tree tag joins the document path and the bookmark name with a semicolon,
				// while the Page element's text runs them together. The bookmark itself is checked
				// by opening the document in a new Word application.
				Assert.Equal(s.Doc + ";BM2", s.Node("All Books/Plans/Roads/Top").Tag);
				Assert.Equal(s.Doc + "BM2", s.Xml.SelectSingleNode("//Chapter[@ChapterName='Roads']/Page[@PageName='Top']").InnerText);
				Word.Document doc = new Word.Application().Documents.Open(s.Doc);
				Assert.Equal("north", doc.Bookmarks.Cast<Word.Bookmark>().Single(b => b.Name == "BM2").Range.Text);
			}
		}

		[Fact]
		public void AddInformationGivesTheChapterANameAndValue()
		{
			using (Session s = new Session())
			{
				s.Select("All Books/Plans/Roads");
				s.Pick("Add/Information", Session.Type("Owner", "Ann"));
				Assert.Contains("<Chapter ChapterName=\"Roads\" Owner=\"Ann\">", s.Saved);
				Assert.Equal(9, s.Node("All Books/Plans/Roads").ImageIndex);
			}
		}

		[Fact]
		public void OpenDocAndDoubleClickShowAndMarkThePageText()
		{
			using (Session s = new Session())
			{
				s.Select("All Books/Plans/Roads/Bridge");
				s.Popup("Open Doc");
				Assert.Equal("Roads and bridges of the north", s.Text.Text);
				// Opening the page selects its bookmarked word. The selection is then cleared, so
				// the later check shows that the double-click selected it again.
				Assert.Equal("bridges", s.Text.SelectedText);

				s.Text.Select(0, 0);
				s.Do(() => Session.Raise(s.Tree, "OnDoubleClick", EventArgs.Empty));
				Assert.Equal("Document Manager - " + s.Doc, s.Window.Text);
				Assert.Equal("bridges", s.Text.SelectedText);
			}
		}

		[Fact]
		public void ShowDocumentsListsThePagesBelowTheBook()
		{
			using (Session s = new Session())
			{
				List<string> texts = new List<string>();
				s.Select("All Books/Plans");
				s.Pick("Display/Show Documents", Session.Read(texts));
				// The collected texts read as the window title, then the headings, then one entry
				// per row, with the two columns joined by a bar.
				Assert.Equal(new[] { "Documents", "Page Name|Document Path", "Bridge|" + s.Doc }, texts);
			}
		}

		[Fact]
		public void ShowInformationListsTheChapterAttributes()
		{
			using (Session s = new Session())
			{
				List<string> texts = new List<string>();
				s.Select("All Books/Plans/Roads");
				s.Pick("Add/Information", Session.Type("Owner", "Ann"));
				s.Pick("Display/Show Information", Session.Read(texts));
				// The chapter's own ChapterName attribute is listed before the added Owner, under
				// headings that differ from the documents list.
				Assert.Equal(new[] { "Information", "Information Name|Actual Information", "ChapterName|Roads", "Owner|Ann" }, texts);
			}
		}

		[Fact]
		public void AboutShowsTheStoreVersion()
		{
			using (Session s = new Session())
			{
				List<string> texts = new List<string>();
				s.Pick("Help/About", Session.Read(texts));
				Assert.Contains("Version 1.0", texts);
			}
		}

		[Fact]
		public void LicensingShowsTheUsesLeftTheCodeAndWhereTheLicenceGoes()
		{
			using (Session s = new Session())
			{
				List<string> texts = new List<string>();
				Assert.True(s.Menu("Help/Licensing").Visible);
				s.Pick("Help/Licensing", Session.Read(texts));
				Assert.Contains("Uses remaining: 21", texts);
				Assert.Contains((string)Session.Field(s.Window, "PassingLicense"), texts);
				Assert.Contains(texts, t => t.EndsWith(Path.Combine(s.Folder, "\\DocManager.lic")));
			}
		}

		[Fact]
		public void MenusToolbarAndIconsFollowTheNodeType()
		{
			using (Session s = new Session())
			{
				s.Pick("File/Open/Word Doc", Session.Open(s.Doc));
				s.Select("All Books");
				Assert.True(s.Menu("Add/Book").Enabled);
				// Toolbar buttons 2 and 3 are expected to follow Add/Chapter and Add/Page in being
				// enabled.
				Assert.False(s.Menu("Add/Chapter").Enabled || s.Menu("Add/Page").Enabled || s.Tools.Buttons[2].Enabled);

				s.Select("All Books/Plans");
				Assert.Equal(10, s.Tree.SelectedNode.ImageIndex);
				Assert.True(s.Menu("Add/Chapter").Enabled && s.Tools.Buttons[2].Enabled);
				Assert.False(s.Menu("Add/Book").Enabled || s.Menu("Add/Page").Enabled || s.Tools.Buttons[3].Enabled);
				s.Tree.SelectedNode.Expand();
				// A book's icon switches between indexes 10 and 1 as it is collapsed and expanded.
				Assert.Equal(1, s.Tree.SelectedNode.ImageIndex);
				s.Tree.SelectedNode.Collapse();
				Assert.Equal(10, s.Tree.SelectedNode.ImageIndex);

				s.Select("All Books/Plans/Roads");
				Assert.True(s.Menu("Add/Page").Enabled && s.Menu("Add/Information").Enabled && s.Tools.Buttons[3].Enabled);
				Assert.False(s.Menu("Add/Chapter").Enabled || s.Tools.Buttons[2].Enabled);
			}
		}
	}
}
