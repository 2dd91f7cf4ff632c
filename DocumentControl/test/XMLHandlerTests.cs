using System.Xml;
using galralia;
using Xunit;

namespace DocumentControl.Tests
{
	public class XMLHandlerTests
	{
		private static XMLHandler Handler()
		{
			XmlDocument store = new XmlDocument();
			store.LoadXml(string.Format(Session.Store, 440, "plan.doc"));
			XMLHandler handler = new XMLHandler();
			handler.MyXMLDoc = store;
			return handler;
		}

		[Fact]
		public void FindBookAndFindChapterFindByNameAlsoWithQuotes()
		{
			XMLHandler handler = Handler();
			Assert.Equal("Plans", handler.FindBook("Plans").Attributes["BookName"].Value);
			Assert.Equal("Roads", handler.FindChapter("Roads").Attributes["ChapterName"].Value);
			handler.FindBook("Plans").Attributes["BookName"].Value = "Ann's \"Plans\"";
			handler.FindChapter("Roads").Attributes["ChapterName"].Value = "Ann's Roads";
			Assert.NotNull(handler.FindBook("Ann's \"Plans\""));
			Assert.NotNull(handler.FindChapter("Ann's Roads"));
			Assert.Null(handler.FindBook("Plans' or '1'='1"));
			Assert.Null(handler.FindChapter("Roads' or '1'='1"));
		}

		[Fact]
		public void CreateNewBookAndChapterCopyAnExportedBookIntoTheStore()
		{
			XMLHandler handler = Handler();
			XmlDocument exported = new XmlDocument();
			exported.AppendChild(exported.ImportNode(handler.FindBook("Plans"), true));

			XmlNode book = handler.CreateNewBook(exported.FirstChild);

			Assert.Same(handler.MyXMLDoc, book.OwnerDocument);
			Assert.Equal("<Book BookName=\"Plans\"><Chapter ChapterName=\"Roads\"><Page PageName=\"Bridge\" PageNameDelete=\"BridgeBM1\"><Document_Path>plan.doc</Document_Path><BookMark>BM1</BookMark></Page></Chapter></Book>", book.OuterXml);
		}
	}
}
