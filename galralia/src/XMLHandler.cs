//
//  Function: This Class will handle manipulating the given XML Document and Elements
//
//  Input: The XML Document and the root element that it is based upon.
//  Output: A Element that is a valid part of the given XML Document
//
using System;
using System.Xml;

namespace galralia
{
	/// <summary>
	/// Summary description for XMLHandler.
	/// </summary>
	public class XMLHandler
	{
        private string apppath;
        public XMLHandler()
		{
		}

        /// <summary>
        /// Gets and Sets the Application Path
        /// The Application path is important so that we know where
        /// the default xml book exists.
        /// </summary>
        public string AppPath
        {
            get
            {
                return this.apppath;
            }
            set
            {
                apppath = value;
            }
        }

        private XmlDocument localXMLDoc;
        /// <summary>
        /// Handles the Loaded XmlDocument
        /// So that users of this class can process the
        /// XMlDocument as well
        /// </summary>
        public XmlDocument MyXMLDoc
        {
            get
            {
                return this.localXMLDoc;
            }
            set
            {
                this.localXMLDoc = value;
            }
        }

        /// <summary>
        /// This function actually finds a book by it's BookName attribute
        /// </summary>
        /// <param name="CurrentNodeName">The book's name</param>
        /// <returns></returns>
        public System.Xml.XmlNode FindBook(string CurrentNodeName)
        {
            //      The Book Name would be the attribute of the Book tag
            string xPath = "//Books/Book[attribute::BookName = " + XPathLiteral(CurrentNodeName) + "]";
            return MyXMLDoc.SelectSingleNode(xPath);
        }

        /// <summary>
        /// Gives the name as an XPath string literal, so that a quote in the name cannot end the
        /// literal early. A name holding both kinds of quote is joined with concat(); no name
        /// gives ''.
        /// </summary>
        public string XPathLiteral(string Name)
        {
            if (Name == null || Name.IndexOf('\'') < 0)
            {
                return "'" + Name + "'";
            }
            if (Name.IndexOf('"') < 0)
            {
                return "\"" + Name + "\"";
            }
            return "concat('" + Name.Replace("'", "', \"'\", '") + "')";
        }

        /// <summary>
        /// This will find a chapter by the given name
        /// </summary>
        /// <param name="CurrentNodeName">The Current Selected Chapter Name</param>
        public XmlNode FindChapter(string CurrentNodeName)
        {
            //Return the XmlNode of the chapter tag, but retrieve the
            //desired page in the objSelectedChapter_Event
            string xPath = "//Book/Chapter[attribute::ChapterName = " + XPathLiteral(CurrentNodeName) + "]";

            return MyXMLDoc.SelectSingleNode(xPath);
        }

        /// <summary>
        /// This function will setup the XMLNode for a new chapter tag
        /// </summary>
        /// <param name="NodeToUse">
        /// The Node that has the correct information to produce this new node
        /// It is a Chapter Node
        /// </param>
        /// <returns>The created new chapter tag</returns>
        public XmlNode CreateNewChapter(XmlNode NodeToUse)
        {
            //I am not going to transfer the data but rather bracket a nice new piece of data
            XmlElement NewChapterTag = localXMLDoc.CreateElement("Chapter");

            XmlAttribute NewChapterTag_Attribute;
            //Setup the Attribute of the new Chapter tag
            foreach(XmlAttribute curChapterAttribute in NodeToUse.Attributes)
            {
                NewChapterTag_Attribute = localXMLDoc.CreateAttribute(curChapterAttribute.Name);
                NewChapterTag_Attribute.Value = curChapterAttribute.Value;
                NewChapterTag.Attributes.Append(NewChapterTag_Attribute);
            }

            //Sets up the Pages
            XmlElement NewPageForNewChapterTag;
            XmlAttribute NewPageName;
            XmlElement Page_DocumentPath;
            XmlElement Page_BookMark;
            XmlNode Page_DataNode;
            // Each child node is treated as a page, and each gets a new Page element holding a
            // Document_Path and a BookMark.
            foreach(XmlNode curchildNode in NodeToUse.ChildNodes)
            {
                //Create the page tag
                NewPageForNewChapterTag = localXMLDoc.CreateElement("Page");
                NewPageName = localXMLDoc.CreateAttribute("PageName");

                Page_DocumentPath = localXMLDoc.CreateElement("Document_Path");
                Page_BookMark = localXMLDoc.CreateElement("BookMark");
                // The document path is read from the child's first child, by position rather than
                // by element name.
                Page_DataNode = curchildNode.FirstChild;
                Page_DocumentPath.InnerText = Page_DataNode.InnerText;
                // The bookmark is looked up by element name, unlike the document path above. A
                // page without a BookMark child yields null here, and reading its text then
                // throws.
                Page_DataNode = curchildNode.SelectSingleNode("BookMark");
                Page_BookMark.InnerText = Page_DataNode.InnerText;

                NewPageForNewChapterTag.AppendChild(Page_DocumentPath);
                NewPageForNewChapterTag.AppendChild(Page_BookMark);
                // The page name comes from the child's first attribute, whatever its name. A child
                // with no attributes makes this index throw.
                NewPageName.Value = curchildNode.Attributes[0].Value;
                NewPageForNewChapterTag.Attributes.Append(NewPageName);
                // Page delete finds a page by its PageNameDelete, so an exported page keeps it.
                if (curchildNode.Attributes["PageNameDelete"] != null)
                {
                    NewPageForNewChapterTag.SetAttribute("PageNameDelete", curchildNode.Attributes["PageNameDelete"].Value);
                }
                NewChapterTag.AppendChild(NewPageForNewChapterTag);
            }

            // The element is created by localXMLDoc but not inserted into it, so the caller must
            // append it where it belongs.
            return NewChapterTag;
        }

        /// <summary>
        /// This function creates a brand new Book tag
        /// </summary>
        /// <param name="NodeToUse">
        /// The Node that has the contents of this book tag
        /// The XmlNode is in the form of a Chapter tag.
        /// </param>
        /// <returns></returns>
        public XmlNode CreateNewBook(XmlNode NodeToUse)
        {
            //Setup the new Book Tag
            XmlElement NewBookTag = localXMLDoc.CreateElement("Book");

            //Setup the New Book Tag's BookName Attribute.
            XmlAttribute NewBookTag_BookName = localXMLDoc.CreateAttribute("BookName");

            NewBookTag.Attributes.Append(NewBookTag_BookName);
            // BookName is copied from the source node's first attribute, by position.
            NewBookTag_BookName.Value = NodeToUse.Attributes[0].Value;
            NewBookTag.Attributes.Append(NewBookTag_BookName);

            //Setup each chapter that is there
            //Since Node To use will be a root node as a book then
            foreach(XmlNode NewChapterNode in NodeToUse)
            {
                NewBookTag.AppendChild(CreateNewChapter(NewChapterNode));
            }

            return NewBookTag;
        }
	}
}
