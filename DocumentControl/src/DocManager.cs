/*
 * Keeps a hierarchy of books, chapters and pages in the XML file DocManage.idm and mirrors it in a
 * tree view. Each page is linked to a Word bookmark, and the document's RTF twin is shown beside
 * the tree. DocManager_Load checks a machine-based license and a trial counter, then builds the
 * tree through walkTree and ElementNodeHandler. The add, rename, delete, import and export
 * handlers change the TreeView and MyDocXML together, and most of them save at once. A node's
 * ImageIndex is its kind: 0 root, 1 or 10 expanded or collapsed book, 2 or 9 chapter without or
 * with extra attributes, 3 page, 4 year.
 */
namespace DocumentControl
{
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;
	using System.Xml;
	using galralia;
	using System.IO;
	using System.Diagnostics;

	public class DocManager : System.Windows.Forms.Form
	{
		private System.Windows.Forms.TreeView treeView1;
		private System.Windows.Forms.ImageList imageList1;
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem mnuAdd;
		private System.Windows.Forms.MenuItem mnuFile;
		private System.Windows.Forms.MenuItem mnuOpen;
		private System.Windows.Forms.MenuItem mnuEdit;
		private System.Windows.Forms.MenuItem mnuSave;
		private System.Windows.Forms.MenuItem mnuChapter;
		private System.Windows.Forms.MenuItem mnuPage;
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.MenuItem mnuSep;
		private System.Windows.Forms.MenuItem mnuDelete;
		private System.Windows.Forms.ContextMenu popUpMenu;
		/// <summary>
		/// In-memory copy of DocManage.idm. Each structural edit changes this document and then
		/// saves it back under AppPath.
		/// </summary>
		private System.Xml.XmlDocument MyDocXML;
		/// <summary>
		/// Page name typed in mnuPage_Click and read by btnAdd_Click. It also prefills the prompt
		/// for the next page.
		/// </summary>
		private string PageName;
		/// <summary>
		/// Root tree node captioned All Books. Every book node hangs under it, and mnuImport_Click
		/// accepts a whole book only when this node is selected.
		/// </summary>
		private System.Windows.Forms.TreeNode All_Documents;
		/// <summary>
		/// Cursor nodes that ElementNodeHandler sets while walkTree runs. Chapters attach to the
		/// current Books node and pages to the current Chapters node, so element order in the XML
		/// decides the nesting.
		/// </summary>
		private System.Windows.Forms.TreeNode Books;
		private System.Windows.Forms.TreeNode Chapters;
		private System.Windows.Forms.TreeNode Years;
		private System.Windows.Forms.TreeNode Page;
		/// <summary>
		/// Chapter node that mnuPage_Click records as the target. btnAdd_Click adds the new page
		/// under it, and mnuExportChapter_Click exports it.
		/// </summary>
		private System.Windows.Forms.TreeNode PageNode;
		private string LastBM;
		private string FileName;
		private string SelectedText;
		/// <summary>
		/// Bookmark and document path split from the selected page's Tag, which has the form
		/// path;bookmark. CurrentBookLoc starts as Default, which OpenPageDoc treats as no page
		/// chosen yet.
		/// </summary>
		private string CurrentBookMark;    
		private string CurrentBookLoc;
		private System.Windows.Forms.MenuItem mnuOpenDoc;
		private int BookMarkNo;
		private System.Windows.Forms.ToolBar toolBar1;
		private System.Windows.Forms.ToolBarButton tbbOpen;
		private System.Windows.Forms.ToolBarButton tbbSave;
		private System.Windows.Forms.ToolBarButton ttbAddChapter;
		private System.Windows.Forms.ToolBarButton ttbPage;
		private System.Windows.Forms.MenuItem mnuChangeName;
		/// <summary>
		/// Path of the Word document currently open. SetUpMenus keeps chapter and page adding
		/// disabled while it is null.
		/// </summary>
		private string CurrentDoc;
		private System.Windows.Forms.MenuItem mnuHelp;
		private System.Windows.Forms.MenuItem mnuAbout;
		private System.Windows.Forms.MenuItem mnuDisplay;
		private System.Windows.Forms.MenuItem mnuShowDocs;
		private System.Windows.Forms.MenuItem mnuImport;
		private System.Windows.Forms.MenuItem mnuInfo;
		private System.Windows.Forms.OpenFileDialog openFileDialog1;
		private System.Windows.Forms.MenuItem mnuExport;
		private XMLHandler DocManageXMLHandler;
		private System.Windows.Forms.MenuItem mnuInformation;
		private System.Windows.Forms.MenuItem mnuOpenWordDoc;
		private System.Windows.Forms.MenuItem mnuOpenControlDoc;
		private System.Windows.Forms.MenuItem mnuCatagory;
		private System.Windows.Forms.MenuItem mnuHidden;
		private System.Windows.Forms.MenuItem mnuCatagoryHid;
		private System.Windows.Forms.MenuItem mnuChapterHid;
		private System.Windows.Forms.MenuItem mnuPageHid;
		private System.Windows.Forms.MenuItem mnuDel;
		private System.Windows.Forms.MenuItem mnuEditSep;
		private System.Windows.Forms.MenuItem mnuExit;
		private ClassLibrary1.DocumentManagerWordManager WordManager;
		/// <summary>
		/// Caption captured on click or before a rename, so the XML node can still be found under
		/// its old name after the tree text changes.
		/// </summary>
		private string Current_Selected_Node_Text;
		private System.Windows.Forms.MenuItem mnuHelpSep;
		private System.Windows.Forms.MenuItem mnuLicensing;		
		/// <summary>
		/// Request string built in DocManager_Load when no license file exists; mnuLicensing_Click
		/// passes it to the Licensing form.
		/// </summary>
		private string PassingLicense;
		private System.Windows.Forms.Splitter splitter1;
		private System.Windows.Forms.Button button1;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.RichTextBox richTextBox1;
		private Licensing The_licensing;

		object readOnly = false; 
		object isVisible = true;
		object missing=System.Reflection.Missing.Value;																						
		object[] parameter=new object[1];

		public DocManager()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();	
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					// Only the reference is dropped here; Word itself is closed in
					// DocManager_Closing.
					WordManager = null;													
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(DocManager));
			this.treeView1 = new System.Windows.Forms.TreeView();
			this.imageList1 = new System.Windows.Forms.ImageList(this.components);
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.mnuFile = new System.Windows.Forms.MenuItem();
			this.mnuOpen = new System.Windows.Forms.MenuItem();
			this.mnuOpenWordDoc = new System.Windows.Forms.MenuItem();
			this.mnuOpenControlDoc = new System.Windows.Forms.MenuItem();
			this.mnuSave = new System.Windows.Forms.MenuItem();
			this.mnuExport = new System.Windows.Forms.MenuItem();
			this.mnuImport = new System.Windows.Forms.MenuItem();
			this.mnuExit = new System.Windows.Forms.MenuItem();
			this.mnuEdit = new System.Windows.Forms.MenuItem();
			this.mnuChangeName = new System.Windows.Forms.MenuItem();
			this.mnuEditSep = new System.Windows.Forms.MenuItem();
			this.mnuDel = new System.Windows.Forms.MenuItem();
			this.mnuAdd = new System.Windows.Forms.MenuItem();
			this.mnuCatagory = new System.Windows.Forms.MenuItem();
			this.mnuChapter = new System.Windows.Forms.MenuItem();
			this.mnuPage = new System.Windows.Forms.MenuItem();
			this.mnuInfo = new System.Windows.Forms.MenuItem();
			this.mnuSep = new System.Windows.Forms.MenuItem();
			this.mnuDelete = new System.Windows.Forms.MenuItem();
			this.mnuOpenDoc = new System.Windows.Forms.MenuItem();
			this.mnuDisplay = new System.Windows.Forms.MenuItem();
			this.mnuShowDocs = new System.Windows.Forms.MenuItem();
			this.mnuInformation = new System.Windows.Forms.MenuItem();
			this.mnuHelp = new System.Windows.Forms.MenuItem();
			this.mnuAbout = new System.Windows.Forms.MenuItem();
			this.mnuHelpSep = new System.Windows.Forms.MenuItem();
			this.mnuLicensing = new System.Windows.Forms.MenuItem();
			this.mnuHidden = new System.Windows.Forms.MenuItem();
			this.mnuCatagoryHid = new System.Windows.Forms.MenuItem();
			this.mnuChapterHid = new System.Windows.Forms.MenuItem();
			this.mnuPageHid = new System.Windows.Forms.MenuItem();
			this.openFileDialog1 = new System.Windows.Forms.OpenFileDialog();
			this.toolBar1 = new System.Windows.Forms.ToolBar();
			this.tbbOpen = new System.Windows.Forms.ToolBarButton();
			this.tbbSave = new System.Windows.Forms.ToolBarButton();
			this.ttbAddChapter = new System.Windows.Forms.ToolBarButton();
			this.ttbPage = new System.Windows.Forms.ToolBarButton();
			this.splitter1 = new System.Windows.Forms.Splitter();
			this.button1 = new System.Windows.Forms.Button();
			this.panel1 = new System.Windows.Forms.Panel();
			this.richTextBox1 = new System.Windows.Forms.RichTextBox();
			this.panel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// treeView1
			// 
			this.treeView1.AllowDrop = true;
			this.treeView1.Dock = System.Windows.Forms.DockStyle.Left;
			this.treeView1.ImageList = this.imageList1;
			this.treeView1.Location = new System.Drawing.Point(0, 0);
			this.treeView1.Name = "treeView1";
			this.treeView1.Size = new System.Drawing.Size(208, 638);
			this.treeView1.Sorted = true;
			this.treeView1.TabIndex = 3;
			this.treeView1.Click += new System.EventHandler(this.treeView1_Click);
			this.treeView1.MouseHover += new System.EventHandler(this.treeView1_MouseHover);
			this.treeView1.DoubleClick += new System.EventHandler(this.treeView1_DoubleClick);
			this.treeView1.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.treeView1_AfterSelect);
			this.treeView1.TextChanged += new System.EventHandler(this.treeView1_TextChanged);
			this.treeView1.BeforeSelect += new System.Windows.Forms.TreeViewCancelEventHandler(this.treeView1_BeforeSelect);
			this.treeView1.AfterLabelEdit += new System.Windows.Forms.NodeLabelEditEventHandler(this.treeView1_AfterLabelEdit);
			this.treeView1.BeforeCollapse += new System.Windows.Forms.TreeViewCancelEventHandler(this.treeView1_BeforeCollapse);
			this.treeView1.BeforeExpand += new System.Windows.Forms.TreeViewCancelEventHandler(this.treeView1_BeforeExpand);
			// 
			// imageList1
			// 
			this.imageList1.ImageSize = new System.Drawing.Size(16, 16);
			this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
			this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.mnuFile,
																					  this.mnuEdit,
																					  this.mnuAdd,
																					  this.mnuDisplay,
																					  this.mnuHelp,
																					  this.mnuHidden});
			// 
			// mnuFile
			// 
			this.mnuFile.Index = 0;
			this.mnuFile.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					this.mnuOpen,
																					this.mnuSave,
																					this.mnuExport,
																					this.mnuImport,
																					this.mnuExit});
			this.mnuFile.Text = "&File";
			// 
			// mnuOpen
			// 
			this.mnuOpen.Index = 0;
			this.mnuOpen.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					this.mnuOpenWordDoc,
																					this.mnuOpenControlDoc});
			this.mnuOpen.Text = "&Open";
			this.mnuOpen.Click += new System.EventHandler(this.mnuOpen_Click);
			// 
			// mnuOpenWordDoc
			// 
			this.mnuOpenWordDoc.Index = 0;
			this.mnuOpenWordDoc.Text = "Word Doc";
			this.mnuOpenWordDoc.Click += new System.EventHandler(this.mnuOpenWordDoc_Click);
			// 
			// mnuOpenControlDoc
			// 
			this.mnuOpenControlDoc.Index = 1;
			this.mnuOpenControlDoc.Text = "Control Doc";
			this.mnuOpenControlDoc.Click += new System.EventHandler(this.mnuOpenControlDoc_Click);
			// 
			// mnuSave
			// 
			this.mnuSave.Index = 1;
			this.mnuSave.Text = "&Save";
			this.mnuSave.Click += new System.EventHandler(this.mnuSave_Click);
			// 
			// mnuExport
			// 
			this.mnuExport.Index = 2;
			this.mnuExport.Text = "Export";
			this.mnuExport.Click += new System.EventHandler(this.mnuBookExport_Click);
			// 
			// mnuImport
			// 
			this.mnuImport.Index = 3;
			this.mnuImport.Text = "Import";
			this.mnuImport.Click += new System.EventHandler(this.mnuImport_Click);
			// 
			// mnuExit
			// 
			this.mnuExit.Index = 4;
			this.mnuExit.Text = "Exit";
			this.mnuExit.Click += new System.EventHandler(this.mnuExit_Click);
			// 
			// mnuEdit
			// 
			this.mnuEdit.Index = 1;
			this.mnuEdit.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					this.mnuChangeName,
																					this.mnuEditSep,
																					this.mnuDel});
			this.mnuEdit.Text = "&Edit";
			this.mnuEdit.Click += new System.EventHandler(this.mnuEdit_Click);
			// 
			// mnuChangeName
			// 
			this.mnuChangeName.Index = 0;
			this.mnuChangeName.Text = "C&hange Name";
			this.mnuChangeName.Click += new System.EventHandler(this.mnuChangeName_Click);
			// 
			// mnuEditSep
			// 
			this.mnuEditSep.Index = 1;
			this.mnuEditSep.Text = "-";
			// 
			// mnuDel
			// 
			this.mnuDel.Index = 2;
			this.mnuDel.Text = "Delete";
			this.mnuDel.Click += new System.EventHandler(this.mnuDelete_Click);
			// 
			// mnuAdd
			// 
			this.mnuAdd.Index = 2;
			this.mnuAdd.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.mnuCatagory,
																					  this.mnuChapter,
																					  this.mnuPage,
																					  this.mnuInfo,
																					  this.mnuSep,
																					  this.mnuDelete,
																					  this.mnuOpenDoc});
			this.mnuAdd.Text = "&Add";
			// 
			// mnuCatagory
			// 
			this.mnuCatagory.Index = 0;
			this.mnuCatagory.Text = "Book";
			this.mnuCatagory.Click += new System.EventHandler(this.mnuCatagory_Click);
			// 
			// mnuChapter
			// 
			this.mnuChapter.Index = 1;
			this.mnuChapter.Text = "C&hapter";
			this.mnuChapter.Click += new System.EventHandler(this.mnuChapter_Click);
			// 
			// mnuPage
			// 
			this.mnuPage.Index = 2;
			this.mnuPage.Text = "Page";
			this.mnuPage.Click += new System.EventHandler(this.mnuPage_Click);
			// 
			// mnuInfo
			// 
			this.mnuInfo.Index = 3;
			this.mnuInfo.Text = "Information";
			this.mnuInfo.Click += new System.EventHandler(this.mnuInfo_Click);
			// 
			// mnuSep
			// 
			this.mnuSep.Index = 4;
			this.mnuSep.Text = "-";
			// 
			// mnuDelete
			// 
			this.mnuDelete.Index = 5;
			this.mnuDelete.Text = "Delete";
			this.mnuDelete.Click += new System.EventHandler(this.mnuDelete_Click);
			// 
			// mnuOpenDoc
			// 
			this.mnuOpenDoc.Index = 6;
			this.mnuOpenDoc.Text = "O&pen Doc";
			this.mnuOpenDoc.Click += new System.EventHandler(this.mnuOpenDoc_Click);
			// 
			// mnuDisplay
			// 
			this.mnuDisplay.Index = 3;
			this.mnuDisplay.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.mnuShowDocs,
																					  this.mnuInformation});
			this.mnuDisplay.Text = "Display";
			// 
			// mnuShowDocs
			// 
			this.mnuShowDocs.Index = 0;
			this.mnuShowDocs.Text = "Show Documents";
			this.mnuShowDocs.Click += new System.EventHandler(this.mnuShowDocs_Click);
			// 
			// mnuInformation
			// 
			this.mnuInformation.Index = 1;
			this.mnuInformation.Text = "Show Information";
			this.mnuInformation.Click += new System.EventHandler(this.mnuInformation_Click);
			// 
			// mnuHelp
			// 
			this.mnuHelp.Index = 4;
			this.mnuHelp.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.mnuAbout,
																					  this.mnuHelpSep,
																					  this.mnuLicensing});
			this.mnuHelp.Text = "Help";
			// 
			// mnuAbout
			// 
			this.mnuAbout.Index = 0;
			this.mnuAbout.Text = "A&bout";
			this.mnuAbout.Click += new System.EventHandler(this.mnuAbout_Click);
			// 
			// mnuHelpSep
			// 
			this.mnuHelpSep.Index = 1;
			this.mnuHelpSep.Text = "-";
			// 
			// mnuLicensing
			// 
			this.mnuLicensing.Index = 2;
			this.mnuLicensing.Text = "Licensing";
			this.mnuLicensing.Click += new System.EventHandler(this.mnuLicensing_Click);
			// 
			// mnuHidden
			// 
			this.mnuHidden.Index = 5;
			this.mnuHidden.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.mnuCatagoryHid,
																					  this.mnuChapterHid,
																					  this.mnuPageHid});
			this.mnuHidden.Text = "Hidden";
			this.mnuHidden.Visible = false;
			// 
			// mnuCatagoryHid
			// 
			this.mnuCatagoryHid.Index = 0;
			this.mnuCatagoryHid.Text = "Book";
			this.mnuCatagoryHid.Click += new System.EventHandler(this.mnuCatagory_Click);
			// 
			// mnuChapterHid
			// 
			this.mnuChapterHid.Index = 1;
			this.mnuChapterHid.Text = "Chapter";
			this.mnuChapterHid.Click += new System.EventHandler(this.mnuChapter_Click);
			// 
			// mnuPageHid
			// 
			this.mnuPageHid.Index = 2;
			this.mnuPageHid.Text = "Page";
			this.mnuPageHid.Click += new System.EventHandler(this.mnuPage_Click);
			// 
			// openFileDialog1
			// 
			this.openFileDialog1.FileOk += new System.ComponentModel.CancelEventHandler(this.openFileDialog1_FileOK);
			// 
			// toolBar1
			// 
			this.toolBar1.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																						this.tbbOpen,
																						this.tbbSave,
																						this.ttbAddChapter,
																						this.ttbPage});
			this.toolBar1.Dock = System.Windows.Forms.DockStyle.Right;
			this.toolBar1.DropDownArrows = true;
			this.toolBar1.ImageList = this.imageList1;
			this.toolBar1.Location = new System.Drawing.Point(728, 0);
			this.toolBar1.Name = "toolBar1";
			this.toolBar1.ShowToolTips = true;
			this.toolBar1.Size = new System.Drawing.Size(24, 638);
			this.toolBar1.TabIndex = 11;
			this.toolBar1.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.toolBar1_ButtonClick);
			// 
			// tbbOpen
			// 
			this.tbbOpen.ImageIndex = 4;
			this.tbbOpen.ToolTipText = "Open Word Document";
			// 
			// tbbSave
			// 
			this.tbbSave.ImageIndex = 5;
			this.tbbSave.ToolTipText = "Save Control Document";
			// 
			// ttbAddChapter
			// 
			this.ttbAddChapter.ImageIndex = 2;
			this.ttbAddChapter.ToolTipText = "Add Chapter";
			// 
			// ttbPage
			// 
			this.ttbPage.ImageIndex = 3;
			this.ttbPage.ToolTipText = "Add A Page";
			// 
			// splitter1
			// 
			this.splitter1.Location = new System.Drawing.Point(208, 0);
			this.splitter1.Name = "splitter1";
			this.splitter1.Size = new System.Drawing.Size(3, 638);
			this.splitter1.TabIndex = 14;
			this.splitter1.TabStop = false;
			// 
			// button1
			// 
			this.button1.Location = new System.Drawing.Point(480, 320);
			this.button1.Name = "button1";
			this.button1.Size = new System.Drawing.Size(24, 16);
			this.button1.TabIndex = 16;
			this.button1.Text = "button1";
			this.button1.Visible = false;
			this.button1.Click += new System.EventHandler(this.button1_Click);
			// 
			// panel1
			// 
			this.panel1.Controls.Add(this.richTextBox1);
			this.panel1.Controls.Add(this.button1);
			this.panel1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panel1.Location = new System.Drawing.Point(211, 0);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(517, 638);
			this.panel1.TabIndex = 17;
			// 
			// richTextBox1
			// 
			this.richTextBox1.BackColor = System.Drawing.SystemColors.Menu;
			this.richTextBox1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.richTextBox1.Location = new System.Drawing.Point(0, 0);
			this.richTextBox1.Name = "richTextBox1";
			this.richTextBox1.Size = new System.Drawing.Size(517, 638);
			this.richTextBox1.TabIndex = 16;
			this.richTextBox1.Text = "";
			// 
			// DocManager
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(752, 638);
			this.Controls.Add(this.panel1);
			this.Controls.Add(this.splitter1);
			this.Controls.Add(this.toolBar1);
			this.Controls.Add(this.treeView1);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Name = "DocManager";
			this.Text = "Document Manager";
			this.Resize += new System.EventHandler(this.DocManager_Resize);
			this.Closing += new System.ComponentModel.CancelEventHandler(this.DocManager_Closing);
			this.Load += new System.EventHandler(this.DocManager_Load);
			this.panel1.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// The main entry point for the application.
		/// </summary>

		[STAThread]
		static void Main() 
		{
			Application.Run(new DocManager());
		}

		private void mnuDocGroup_Click(object sender, System.EventArgs e)
		{
			
			
		}
		
		

		private void btnAdd_Click(object sender, System.EventArgs e)
		{
			// Finds the chapter whose ChapterName equals the target node's text, under any book.
			// The name goes through XPathLiteral before it is spliced into the expression, and a
			// missing chapter leaves FindNode null, so the append below fails into the catch.
			string xPath = "//Book/Chapter[attribute::ChapterName = " + DocManageXMLHandler.XPathLiteral(PageNode.Text) + "]";
			BookMarkNo = BookMarkNo + 1;
			string strBookMark ;					
			
			// Word creates the bookmark and returns its name. That name becomes the page's link
			// into the document.
			strBookMark = WordManager.BookMarkAdd();
			
			XmlNode FindNode = MyDocXML.SelectSingleNode(xPath);
			try
			{
				XmlElement NewPage = MyDocXML.CreateElement("Page");
				XmlAttribute newAtt = MyDocXML.CreateAttribute("PageName");
				XmlAttribute newAttDelete = MyDocXML.CreateAttribute("PageNameDelete");
				
				
				
				// Element order matters here: ElementNodeHandler reads the path from FirstChild
				// and the bookmark from LastChild.
				XmlElement Document_Path = MyDocXML.CreateElement("Document_Path");
				XmlElement BookMark = MyDocXML.CreateElement("BookMark");
			
				Document_Path.InnerText = CurrentDoc;
				BookMark.InnerText = strBookMark;
	
				NewPage.AppendChild(Document_Path);
				NewPage.AppendChild(BookMark);
			
				newAtt.Value = PageName;
				// PageNameDelete joins page name and bookmark, e.g. Intro with bookmark X gives
				// IntroX. mnuDelete_Click rebuilds the same value from the node text and
				// CurrentBookMark to find this exact page.
				newAttDelete.Value = PageName+strBookMark;
				NewPage.Attributes.Append(newAtt);
				NewPage.Attributes.Append(newAttDelete);
				FindNode.AppendChild(NewPage);

			
				TreeNode newNode =new TreeNode();
				newNode.Text = PageName;
				newNode.ImageIndex = 3;
				newNode.SelectedImageIndex = 3;
				// Same two values as the XML, in the form path;bookmark, which the selection
				// handlers split on the semicolon.
				newNode.Tag = CurrentDoc + ";" + strBookMark;
			
				PageNode.Nodes.Add(newNode);

				string SavePath = DocManageXMLHandler.AppPath + "\\DocManage.idm"; 
			
				MyDocXML.Save(SavePath);
			}
			catch (Exception e1)
			{
				MessageBox.Show(e1.Message,"Error",MessageBoxButtons.OK,MessageBoxIcon.Error);
			}								   
	  
		}
	

		private void btnAddSub_Click(object sender, System.EventArgs e)
		{
			
			int pos = 0;

			// Copies the rich-text selection so callers can offer it as a default name.
			SelectedText = richTextBox1.SelectedText;																			  
			
			if (SelectedText.Length != 0)
			{
				// RichTextBox.Find selects what it finds, so these calls move the selection: first
				// to the earliest match of the text, then to the next whole-word match after it.
				pos = richTextBox1.Find(SelectedText);
				richTextBox1.Find(SelectedText,pos+SelectedText.Length,RichTextBoxFinds.WholeWord);
			}
			// A trailing newline from a selection that ran to the end of a line is cut before the
			// text goes to Word.
			if (SelectedText.EndsWith("\n")) 
			{
				SelectedText = SelectedText.Substring(0,SelectedText.Length - 1);
			}
			
			// The add handlers run this before btnAdd_Click calls BookMarkAdd.
			WordManager.GetSelectedRange(SelectedText);
		}

		private void mnuOpen_Click(object sender, System.EventArgs e)
		{
		}
		
		private void DocManager_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			WordManager.CloseWord();
		}


		private void DocManager_Load(object sender, System.EventArgs e)
		{
			// Both helpers are created before the try, so they exist even when loading the data
			// file fails.
			WordManager = new ClassLibrary1.DocumentManagerWordManager();
			bool hasError = false;
			DocManageXMLHandler = new galralia.XMLHandler();
			// AppPath is the working directory, and DocManage.idm and DocManager.lic are both read
			// relative to it. If the data file cannot be opened, the FileStream throws and the
			// catch below starts an empty tree.
			DocManageXMLHandler.AppPath = Directory.GetCurrentDirectory();
			try
			{
				richTextBox1.ShowSelectionMargin=true;
				FileStream objStream = new FileStream("DocManage.idm",FileMode.Open);
				long fstChar=0;
				long sndChar=0;
				long thrChar=0;
				if (objStream != null)
				{
					FileStream licStream = null;
					string licPath = DocManageXMLHandler.AppPath + "\\DocManager.lic";
					// Fills the three numbers from the end of the machine name; they are tested
					// against the license file next.
					GetKeyChars(ref fstChar,ref sndChar,ref thrChar);
					if (File.Exists(licPath))
					{
						licStream = new FileStream("DocManager.lic",FileMode.Open);
					}
					// With a license file present, the first two digits of each of its first three
					// semicolon-separated fields are subtracted from the three numbers. Only a
					// zero sum, tested further down, skips the trial checks and hides the
					// Licensing menu.
					if (licStream != null)
					{
						licStream.Close();
						StreamReader licReader = new StreamReader("DocManager.lic");
						String LicInfoString = licReader.ReadToEnd();
						string[] LicInfoA = LicInfoString.Split(Convert.ToChar(";"));
						fstChar = fstChar - Convert.ToInt32(LicInfoA[0].Substring(0,2));
						sndChar = sndChar - Convert.ToInt32(LicInfoA[1].Substring(0,2));
						thrChar = thrChar - Convert.ToInt32(LicInfoA[2].Substring(0,2));											
					}
					else
					{

						// Without a license file, a request string is built from the three numbers
						// plus two digits from each of three draws of a fixed-seed Random. fstChar
						// is then set to 1, so the sum below cannot come out zero.
						Random rnd = new Random(9);
						PassingLicense = fstChar + rnd.Next().ToString().Substring(1,2) + "-" + 
							sndChar + rnd.Next().ToString().Substring(1,2) + "-" +
							thrChar + rnd.Next().ToString().Substring(1,2);
						
						this.mnuLicensing.Visible = true;
						fstChar = 1;
					}
					objStream.Close();
					
					MyDocXML = new XmlDocument();
					string docPath = DocManageXMLHandler.AppPath + "\\DocManage.idm";
					MyDocXML.Load(docPath);
					DocManageXMLHandler.MyXMLDoc = MyDocXML;
					All_Documents = new TreeNode("All Books",0,0);

					// Expects the declaration as the first child, so ChildNodes[1] is the root
					// element. Its first child carries the v attribute that the branch below
					// compares and counts up.
					XmlNode DocManageRoot = MyDocXML.ChildNodes[1];
					XmlNode root = DocManageRoot.FirstChild;
				
					if ((fstChar+sndChar+thrChar)!=0)
					{
						string versValue = root.Attributes["v"].Value;
						// v is compared as text. 521 leaves it alone, and 452 shows the expiry
						// message and closes the form. Any other value shows the trial warning and
						// is raised by one, e.g. 440 becomes 441, which the Save below writes
						// back.
						if (root.Attributes["v"].Value != "521")
						{
							if (root.Attributes["v"].Value == "452")
							{
								MessageBox.Show("This trial has expired!", "Expired", MessageBoxButtons.OK);
								hasError = true;
								this.Close();
								return;
							}
							else
							{
								The_licensing = new Licensing();
								The_licensing.UsesRemaining = root.Attributes["v"].Value;
								MessageBox.Show("This is a trial version.", "Trial Version", MessageBoxButtons.OK, MessageBoxIcon.Warning);
								root.Attributes["v"].Value = Convert.ToString(Convert.ToInt32(versValue) + 1);
							}
						}
					}
					else
					{
						this.mnuLicensing.Visible = false;
					}

					if (!hasError) 
					{
						// walkTree leaves the last book in Books without attaching it, so it is
						// added here before the root goes into the tree.
						walkTree(DocManageRoot);
						if (Books != null)
						{
							All_Documents.Nodes.Add(Books);
						}
						treeView1.Nodes.Add(All_Documents);
						String FileName = "";
						// OpenWord enables ttbAddChapter, and the lines below disable it again
						// until BeforeSelect enables the buttons for a fitting node.
						OpenWord(FileName);
						this.ttbPage.Enabled = false;
						this.ttbAddChapter.Enabled = false;
						this.treeView1.LabelEdit = true;

						// Saving at once stores the raised v attribute.
						MyDocXML.Save(docPath);

					}
				}
			}
			catch (Exception e1)
			{
				// A null Books means no book was read, as when DocManage.idm is missing, so the
				// form starts with an empty root. A failure after books were read is only
				// reported.
				if (Books == null)
				{
					All_Documents = new TreeNode("All Books",0,0);
					this.treeView1.Nodes.Add(All_Documents);

					String FileName = "";
					OpenWord(FileName);
					this.ttbPage.Enabled = false;
					this.ttbAddChapter.Enabled = false;
					this.treeView1.LabelEdit = true;
					this.mnuChapter.Enabled = false;
					this.mnuPage.Enabled = false;
				}
				else
				{
					MessageBox.Show(e1.Message);
				}
		
			}
			// The context menu starts empty; SetUpMenus fills it on each selection.
			this.Menu = this.mainMenu1;
			this.popUpMenu = new ContextMenu();
			treeView1.ContextMenu = popUpMenu;

			CurrentBookLoc = "Default";

			
  
		}

		/// <summary>
		/// Depth-first pass that hands each child element to ElementNodeHandler before descending
		/// into it. A Book is therefore seen before its Chapters, and a Chapter before its Pages.
		/// The node passed in is not handled itself, only its descendants.
		/// </summary>
		private void walkTree(XmlNode currNode)
		{
				

			if (currNode.HasChildNodes)
			{
				int children = currNode.ChildNodes.Count;
				for (int x = 0;x <= children - 1;x++)
				{
					XmlNode aChild = currNode.ChildNodes[x];
					switch (aChild.NodeType)
					{
						case XmlNodeType.Element :
							ElementNodeHandler(aChild);
							break;
						case XmlNodeType.Attribute:
							ElementNodeHandler(aChild);
							break;
						case XmlNodeType.Document:
							break;
						case XmlNodeType.XmlDeclaration:
							break;
					}

					walkTree(aChild);
				}
			}
                
			
		}

		/// <summary>
		/// Turns one element into a tree node, taking its caption from the first attribute. That
		/// attribute has to be BookName, ChapterName or PageName.
		/// </summary>
		private void ElementNodeHandler(XmlNode workNode)
		{
			switch(workNode.LocalName)
			{
				case "Book":
					// A new Book closes the previous one by adding it to the root; the caller adds
					// the final book.
					if (Books != null)
					{
						All_Documents.Nodes.Add(Books);
					}
					Books = new TreeNode(workNode.Attributes[0].Value,10,10);
					break;
				case "Chapter":
					int graphNum = 0;
					// Counts attributes besides ChapterName. Any extra information added by
					// mnuInfo_Click gives icon 9, and none gives 2; e.g. ChapterName plus Author
					// counts 1 and shows 9.
					foreach (XmlAttribute attr in workNode.Attributes)
					{
						if (attr.Name != "ChapterName")
						{
							graphNum++;
						}
					}
					if (graphNum > 0)
					{
						graphNum = 9;
					}
					else
					{
						graphNum = 2;
					}
					Chapters = new TreeNode(workNode.Attributes[0].Value,graphNum,graphNum);
					Books.Nodes.Add(Chapters);
					break;
				case "Year":
					// Years hang on the current book, as chapters do.
					Years = new TreeNode(workNode.Attributes[0].Value,4,4);
					Books.Nodes.Add(Years);
					break;
				case "Page":
					Page = new TreeNode(workNode.Attributes[0].Value,3,3);
					Chapters.Nodes.Add(Page);
					string path;
					path = "";
					// The page tag joins the Document_Path and BookMark texts as path;bookmark. A
					// page without children gets an empty string.
					if (workNode.FirstChild != null)
					{
						path = workNode.FirstChild.InnerText + ";" + workNode.LastChild.InnerText;
					}
					Page.Tag = path;
					break;
			}
		}
		
		
		

		private void mnuEdit_Click(object sender, System.EventArgs e)
		{
			
		}

		/// <summary>
		/// Appends to nodeParent a child element named strTag that holds strValue as text.
		/// </summary>
		private void addTextElement(XmlDocument doc, XmlElement nodeParent, string strTag, string strValue)
		{

			XmlElement node = doc.CreateElement(strTag);
			XmlText value = doc.CreateTextNode(strValue);
			nodeParent.AppendChild(node);
			node.AppendChild(value);
		}


		private void mnuSave_Click(object sender, System.EventArgs e)
		{
			// A failed Word save is ignored, so the XML below is still written.
			try
			{
				WordManager.Save();
			}
			catch(Exception)
			{}
			string SavePath = DocManageXMLHandler.AppPath + "\\DocManage.idm"; 
			MyDocXML.Save(SavePath);
			return;
		}

		private void mnuChapter_Click(object sender, System.EventArgs e)
		{
			// Adds a chapter under the selected book.
			TreeNode Book_Selected_Node = treeView1.SelectedNode;
			string xPath = "//Books/Book[attribute::BookName = " + DocManageXMLHandler.XPathLiteral(Book_Selected_Node.Text) + "]";

			// Position 2 refuses a selection that is itself a chapter with icon 2.
			if (CheckTreePosition(2,Book_Selected_Node))
			{
				InBox inbox1 = new InBox();
				// Captures the rich-text selection so it can prefill the chapter name.
				btnAddSub_Click(sender,e);
				inbox1.LableString = "Enter Chapter";
				inbox1.strTextInput = this.SelectedText;
				inbox1.ShowDialog();
				if (inbox1.Answ)
				{																	
					string xChapterName = inbox1.strInputData;
					if (xChapterName.Trim() != "")
					{
						XmlNode FindNode = MyDocXML.SelectSingleNode(xPath);
						if (FindNode != null)
						{
							// When FindChapter returns a node for the name, the new chapter is
							// refused. The tree then jumps to the existing node by scanning the
							// direct children of every book.
							XmlNode ChapNode = DocManageXMLHandler.FindChapter(xChapterName);
							if (ChapNode == null)
							{
								TreeNode newNode = new TreeNode();
								newNode.Text = xChapterName;
								newNode.ImageIndex = 2;
								newNode.SelectedImageIndex = 2;
								Book_Selected_Node.Nodes.Add(newNode);
								XmlElement Chapter_Element = MyDocXML.CreateElement("Chapter");
								XmlAttribute Chap_Att = MyDocXML.CreateAttribute("ChapterName");
								Chapter_Element.Attributes.Append(Chap_Att);
								Chap_Att.Value = xChapterName;
								Chapter_Element.Attributes.Append(Chap_Att);
								FindNode.AppendChild(Chapter_Element);
								// Selecting the new node fires AfterSelect, which rebuilds the
								// menus for a chapter.
								this.treeView1.SelectedNode = newNode;
								string SavePath = DocManageXMLHandler.AppPath + "\\DocManage.idm"; 
								MyDocXML.Save(SavePath);
							}
							else
							{
								MessageBox.Show("Chapter name error!","Syntax Error",MessageBoxButtons.OK,MessageBoxIcon.Warning);			
								foreach (TreeNode crawl_book in All_Documents.Nodes)
								{
									foreach (TreeNode crawl_node in crawl_book.Nodes)
									{
										if (crawl_node.Text == xChapterName)
										{
											treeView1.SelectedNode = crawl_node;
										}
									}
								}
							}
						}

					}
				}
				else
				{
					return;
				}
			}
		}
  

		/// <summary>
		/// Adds a book under the Books element. Position 1 refuses an expanded book (1) directly
		/// and a collapsed one (10) through the check inside CheckTreePosition.
		/// </summary>
		private void mnuCatagory_Click(object sender, System.EventArgs e)
		{
			TreeNode Book_Selected_Node = treeView1.SelectedNode;
			string xPath = "//Books";
			if (CheckTreePosition(1,Book_Selected_Node))
			{
				InBox inbox1 = new InBox();
				inbox1.LableString = "Enter Catagory";				
				inbox1.ShowDialog();
				string xBookName = inbox1.strInputData;
				if (xBookName != null)
				{
					if (xBookName.Trim() != "")
					{
						TreeNode newNode = new TreeNode();
						newNode.Text = xBookName;
						// New books start collapsed (10) but show the expanded icon 1 while
						// selected.
						newNode.ImageIndex = 10;
						newNode.SelectedImageIndex = 1;

						Book_Selected_Node.Nodes.Add(newNode);

						XmlNode FindNode = MyDocXML.SelectSingleNode(xPath);

						XmlElement Catag_Element = MyDocXML.CreateElement("Book");
						XmlAttribute Catag_Att = MyDocXML.CreateAttribute("BookName");

						Catag_Element.Attributes.Append(Catag_Att);
						Catag_Att.Value = xBookName;
						Catag_Element.Attributes.Append(Catag_Att);

						FindNode.AppendChild(Catag_Element);

						string SavePath = DocManageXMLHandler.AppPath + "\\DocManage.idm"; 
						MyDocXML.Save(SavePath);
					}
				}
			}
		}

		private void mnuPage_Click(object sender, System.EventArgs e)
		{

			// PageNode records the chapter that btnAdd_Click will add the page to.
			PageNode = treeView1.SelectedNode;
			if (CheckTreePosition(3,PageNode))
			{
				
				try
				{
					InBox inbox1 = new InBox();
					btnAddSub_Click(sender,e);
					inbox1.LableString = "Enter Page Name";
					// The prompt is prefilled with the previous page name, not with the captured
					// selection.
					inbox1.strTextInput = this.PageName;
					inbox1.ShowDialog();
					if (inbox1.Answ)
					{
						PageName = inbox1.strInputData;						  
						if (PageName.Trim()!="")
						{
							EventArgs ev1 = new EventArgs();
							// btnAdd_Click builds the page and saves the XML. mnuSave_Click then
							// saves the Word document, which holds the new bookmark, and writes
							// the XML again.
							btnAdd_Click(sender,ev1);
							mnuSave_Click(sender,ev1);
						}
					}
				}
				catch(Exception e1)
				{
					MessageBox.Show(e1.Message,"Error",MessageBoxButtons.OK,MessageBoxIcon.Error);
				}
			}
		}

		/// <summary>
		/// Returns false, after a message, when the selection has the same icon as the kind being
		/// added, or when it is a collapsed book (10) and a book is being added (position below 2).
		/// Examples: position 3 on a page fails, and position 2 on a collapsed book passes. Every
		/// other icon falls through the empty cases and passes.
		/// </summary>
		private bool CheckTreePosition(int position,TreeNode NodeToAppendTo)
		{
			bool error=false;
			if (NodeToAppendTo.ImageIndex == position)
			{
				MessageBox.Show(this,"This selection is the wrong type.");
				return false;
			}
			else
			{
				int currentPos = NodeToAppendTo.ImageIndex ;
				switch(currentPos)
				{
					case 0 :
						break;
					case 1 :
						break;
					case 2 :
						break;
					case 3 :
						break;
					case 4 :
						break;
					case 5 :
						break;
					case 10 :
						if (position< 2)
						{
							error = true;
						}
						break;
				}

				if (error)
				{
					MessageBox.Show(this,"This selection is the wrong type.");
					return false;
				}
			}
			return true;
		}

		/// <summary>
		/// Deletes the selected item from both the XML and the tree after confirmation, choosing
		/// the XPath query by the node's icon.
		/// </summary>
		private void mnuDelete_Click(object sender, System.EventArgs e)
		{
			string xPath;
			string xPageName;
			XmlNode ChildToDel;
			XmlNode ParentOfNode;
			XmlNode PageDel = null;

			DialogResult result1 = MessageBox.Show("Confirm Delete...","Delete Item",MessageBoxButtons.YesNo,MessageBoxIcon.Question);
			if (result1 == DialogResult.Yes)
			{
				switch(treeView1.SelectedNode.ImageIndex)
				{
					case 1 :
						//Catagory
						try
						{			  
							xPath = "//Books/Book[attribute::BookName = " + DocManageXMLHandler.XPathLiteral(treeView1.SelectedNode.Text) + "]";
					
							ChildToDel = MyDocXML.SelectSingleNode(xPath);

							ParentOfNode = ChildToDel.ParentNode;
						
							ParentOfNode.RemoveChild(ChildToDel);						
							treeView1.SelectedNode.Remove();
						}
						catch(Exception)
						{
							MessageBox.Show("Error Deleting Book");						
						}
						break;

					case 2 :
					case 9 :
						//Chapter
						try
						{
							xPath = "//Book/Chapter[attribute::ChapterName = " + DocManageXMLHandler.XPathLiteral(treeView1.SelectedNode.Text) + "]";
							ChildToDel = MyDocXML.SelectSingleNode(xPath);
					
							// A chapter's pages are removed before the chapter itself is detached
							// from its book.
							foreach(XmlNode Page_Child in ChildToDel)
							{
								ChildToDel.RemoveChild(Page_Child);
							}      
							ParentOfNode = ChildToDel.ParentNode;
							ParentOfNode.RemoveChild(ChildToDel);
							treeView1.SelectedNode.Remove();
						}
						catch(Exception)
						{					
							MessageBox.Show("Chapter Delete Error");
						}

						break;
					
					case 3 :
						//page

						try
						{
							xPath = "//Book/Chapter[attribute::ChapterName = " + DocManageXMLHandler.XPathLiteral(treeView1.SelectedNode.Parent.Text) + "]";
							ChildToDel = MyDocXML.SelectSingleNode(xPath);
							// The page is matched on PageNameDelete, which is the node text plus
							// CurrentBookMark, the bookmark of the last clicked or selected page.
							// The // path searches the whole document, so RemoveChild succeeds
							// only if the match is a child of this chapter.
							xPageName = CurrentBookMark;
							xPath = "//Page[attribute::PageNameDelete = " + DocManageXMLHandler.XPathLiteral(treeView1.SelectedNode.Text+ xPageName) + "]";
							PageDel = ChildToDel.SelectSingleNode(xPath);
							ChildToDel.RemoveChild(PageDel);						
							treeView1.SelectedNode.Remove();
						}
						catch(Exception)
						{
							MessageBox.Show("Error Deleting Page");						
						}
						break;

					case 10 :
						//Book
						try
						{
							xPath = "//Books/Book[attribute::BookName = " + DocManageXMLHandler.XPathLiteral(treeView1.SelectedNode.Text) + "]";
					
							ChildToDel = MyDocXML.SelectSingleNode(xPath);
							ParentOfNode = ChildToDel.ParentNode;
							ParentOfNode.RemoveChild(ChildToDel);						
							treeView1.SelectedNode.Remove();
						}
						catch(Exception)
						{
							MessageBox.Show("Error Deleting Book");						
						}
						break;

				}
				// Runs for every confirmed delete, including a failed one or a root selection.
				string SavePath = DocManageXMLHandler.AppPath + "\\DocManage.idm";
				MyDocXML.Save(SavePath);
			}
			
		}

		private void OpenWord(object FileName)
		{
			ttbAddChapter.Enabled = true;
		}

		private void openFileDialog1_FileOK(object Sender, CancelEventArgs ev) 
		{

		}

		/// <summary>
		/// Lets the user pick a Word document, opens it through WordManager, and loads the RTF file
		/// of the same name into the rich text box.
		/// </summary>
		private void OpenWordDoc()
		{
			try
			{
				string SaveControlDoc ="";
				if (openFileDialog1.ShowDialog() == DialogResult.OK)
				{
					FileName = openFileDialog1.FileName;
					WordManager.OpenDocument(FileName);	
					// The RTF path swaps the last three characters of the name, e.g. Guide.doc
					// becomes Guide.rtf. That file must exist, or LoadFile throws into the catch.
					SaveControlDoc = FileName.Substring(0,FileName.Length -3);
					SaveControlDoc +="rtf";
					this.richTextBox1.LoadFile(SaveControlDoc);
					this.CurrentDoc = FileName;
					TreeNode Book_Selected_Node = treeView1.SelectedNode;
					
					// A document is now open, so SetUpMenus can enable chapter and page adding.
					SetUpMenus(Book_Selected_Node);
				}
			}
			catch(Exception e1)
			{
				// This exact message text gets the Word-closed notice; any other error shows its
				// own message.
				if (e1.Message == "The RPC server is unavailable.")
				{
					MessageBox.Show(this,"Word was closed, must restart","Error",MessageBoxButtons.OK,MessageBoxIcon.Information,MessageBoxDefaultButton.Button1);
				}
				else
				{
					MessageBox.Show(this,e1.Message,"Error",MessageBoxButtons.OK,MessageBoxIcon.Information,MessageBoxDefaultButton.Button1);
				}
			}
		}

		private void mnuOpenDoc_Click(object sender, System.EventArgs e)
		{
			OpenPageDoc();
		}

		/// <summary>
		/// Only pages (icon 3) open. When the page's document, CurrentBookLoc, differs from
		/// CurrentDoc, that document and its RTF twin are loaded first, and only then is the
		/// bookmark located.
		/// </summary>
		private void OpenPageDoc()
		{
			bool hadError = false;

			if (treeView1.SelectedNode.ImageIndex == 3)
			{

				// Passes once a document is open or a page has been selected.
				if ((CurrentDoc != null) ||(CurrentBookLoc != "Default"))
				{
					if (CurrentDoc != CurrentBookLoc)
					{
						try
						{
							
							WordManager.OpenDocument(CurrentBookLoc);
							string SaveControlDoc = CurrentBookLoc;
							SaveControlDoc = SaveControlDoc.Substring(0,SaveControlDoc.Length -3);
							SaveControlDoc +="rtf";
							
							this.richTextBox1.Clear();
							this.richTextBox1.LoadFile(SaveControlDoc);
							
							// Recording the path keeps the next open of a page in the same
							// document from reloading it.
							CurrentDoc = CurrentBookLoc;
						}
						catch(Exception e1)
						{
							if (e1.Message == "The RPC server is unavailable.")
							{
								MessageBox.Show(this, "Word was closed, must restart","Error",MessageBoxButtons.OK,MessageBoxIcon.Information,MessageBoxDefaultButton.Button1);
								hadError = true;										
							}
							else
							{
								MessageBox.Show(this,e1.Message,"Error",MessageBoxButtons.OK,MessageBoxIcon.Information,MessageBoxDefaultButton.Button1);								
								hadError = true;
							}
						}
					}
				}
				// hadError skips the bookmark lookup when the document could not be opened.
				if (!hadError)
				{
					try
					{					
						// Asks Word for the bookmark's text, then finds and selects that text in the
						// rich text box and scrolls to it.
						int foundAt = 0;
						string name = WordManager.FindBookMark(CurrentBookMark,ref foundAt);
						// The search starts at character 0, so the first occurrence of the
						// bookmark's text is selected, even when the same text appears earlier
						// than the bookmark.
						int found = richTextBox1.Find(name,0,RichTextBoxFinds.None);
						if (found != -1)
						{
							richTextBox1.Select(found,name.Length);
						}
						this.richTextBox1.Focus();
						this.richTextBox1.ScrollToCaret();
						
						TreeNode Book_Selected_Node = treeView1.SelectedNode;
					
						SetUpMenus(Book_Selected_Node);
					}
					catch(Exception)
					{
						MessageBox.Show("Must restart application, no Word available");
					}

					

				}
			}
		}

		/// <summary>
		/// Dispatches by the button's image index as set in InitializeComponent: 2 adds a chapter,
		/// 3 adds a page, 4 opens a Word document and 5 saves.
		/// </summary>
		private void toolBar1_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
		{
			EventArgs ev = new EventArgs();
			switch (e.Button.ImageIndex)
			{
				case 2 :
					btnAddSub_Click(sender,ev);
					mnuChapter_Click(sender,ev);
					break;
				case 3 :
					btnAddSub_Click(sender,ev);
					mnuPage_Click(sender,ev);
					break;
				case 4 :
					this.mnuOpenWordDoc_Click(sender,ev);
					// The title shows WordManager.CurrentDocument after the open attempt, whether
					// or not a file was chosen.
					this.Text = "Document Manager - " + WordManager.CurrentDocument;
					break;
				case 5 :
					this.mnuSave_Click(sender,ev);
					break;
				case 6 :
					break;

				default :
					break;
			}
		}

		/// <summary>
		/// Returns true when any child of NodeAddedTo has a first attribute equal to NewNodeName. A
		/// child without attributes, such as a text node, has null Attributes, so the loop throws
		/// and the method reports false after a message.
		/// </summary>
		private bool CheckForDup(XmlNode NodeAddedTo,string NewNodeName)
		{
			try
			{
				foreach(XmlNode check_NewNodeName in NodeAddedTo)
				{
					if (check_NewNodeName.Attributes[0].Value == NewNodeName)
					{
						return true;
					}
				}
				return false;
			}
			catch(Exception)
			{
				MessageBox.Show("Missed the connection");
				return false;
			}
		}
		


		
		


		private void mnuChangeName_Click(object sender, System.EventArgs e)
		{
			TreeNode Book_Selected_Node = treeView1.SelectedNode;

			InBox inbox1 = new InBox();
			inbox1.LableString = "Enter New Name";
			inbox1.strTextInput = Book_Selected_Node.Text;
			inbox1.ShowDialog();
			if (inbox1.Answ)
			{
				// The old text is saved before the rename so reName_Node can find the XML node by
				// it.
				Current_Selected_Node_Text = Book_Selected_Node.Text;
				Book_Selected_Node.Text = inbox1.strInputData;
				
				this.reName_Node(this.treeView1.SelectedNode);

				// mnuSave_Click writes the renamed XML to disk.
				mnuSave_Click(sender,e);
			}
		}

		

		/// <summary>
		/// Rebuilds DocManage.idm from the tree rather than from MyDocXML. The children of each top
		/// node become Book elements, their children become Chapters, and theirs become Pages with
		/// Document_Path and BookMark taken from the Tag.
		/// </summary>
		private void SaveTreeNodesAsXML()
		{

			string path = "DocManage.idm";
			TextWriter textWriter = new StreamWriter(path);

			XmlTextWriter xmlWriter = new XmlTextWriter(textWriter);
			xmlWriter.WriteStartDocument(true);

			// Start the root element
			xmlWriter.WriteStartElement("CT","All_Documents","JRT");
			xmlWriter.WriteAttributeString("AllDir","All Documents");
			xmlWriter.WriteAttributeString("Version","1.0");

			// Start the BOOK element
			xmlWriter.WriteStartElement("Books");
			// Process the Nodes Collection of TreeView1
			foreach (TreeNode specialbooks in treeView1.Nodes)
			{
				foreach (TreeNode catagoryNode in specialbooks.Nodes)
				{

					xmlWriter.WriteStartElement("Book");
					xmlWriter.WriteAttributeString("BookName",catagoryNode.Text);
				

					foreach (TreeNode chapterNode in catagoryNode.Nodes)
					{
						xmlWriter.WriteStartElement("Chapter"); 
						xmlWriter.WriteAttributeString("ChapterName",chapterNode.Text);
					
						foreach (TreeNode pageNode in chapterNode.Nodes)
						{
							xmlWriter.WriteStartElement("Page");
							xmlWriter.WriteAttributeString("PageName",pageNode.Text);

							string Node_Tag = (string)pageNode.Tag;
							string strBookMark = "";
							string strDocPath = "";
							if (Node_Tag != null)
							{
								// The Tag is path;bookmark, so index 0 is the path and index 1 the
								// bookmark.
								string[] splitPath = Node_Tag.Split(';');
								strBookMark = splitPath[1];
								strDocPath = splitPath[0];
							}
						
							xmlWriter.WriteElementString("Document_Path",strDocPath);
							xmlWriter.WriteElementString("BookMark",strBookMark);
							xmlWriter.WriteEndElement();
						}
						// WriteFullEndElement writes an explicit closing tag, even for a chapter
						// without pages.
						xmlWriter.WriteFullEndElement();
					}
					xmlWriter.WriteEndElement();
				}
			}
			xmlWriter.WriteEndElement();
			xmlWriter.WriteEndDocument();
			xmlWriter.Flush();
			xmlWriter.Close();
			
		}

		private void mnuAbout_Click(object sender, System.EventArgs e)
		{
			About AboutBox = new About();
			// The About text is the value of the second attribute on the document's root element.
			AboutBox.LableString = MyDocXML.DocumentElement.Attributes[1].Value;
			AboutBox.ShowDialog();
			return;
		}

		/// <summary>
		/// Finds the XML node for the selection and shows it in ListOfDocs. Errors are swallowed,
		/// and a root selection opens the dialog with no node set.
		/// </summary>
		private void mnuShowDocs_Click(object sender, System.EventArgs e)
		{
			XmlNode nodeToExplode;
			ListOfDocs ExplodedNode = new ListOfDocs();
			try
			{
				switch (treeView1.SelectedNode.ImageIndex)
				{
					case 1 :
					case 10 :
						//Catagory
						string xPath = "//Books/Book[attribute::BookName = " + DocManageXMLHandler.XPathLiteral(treeView1.SelectedNode.Text) + "]";
						nodeToExplode = MyDocXML.SelectSingleNode(xPath);
						ExplodedNode.NodeToExplode = nodeToExplode;
						break;
					case 2 :
						//Chapter
						xPath = "//Book/Chapter[attribute::ChapterName = " + DocManageXMLHandler.XPathLiteral(treeView1.SelectedNode.Text) + "]";
						nodeToExplode = MyDocXML.SelectSingleNode(xPath);
						ExplodedNode.NodeToExplode = nodeToExplode;
						break;
					case 3 :
						//page
						xPath = "//Book/Chapter[attribute::ChapterName = " + DocManageXMLHandler.XPathLiteral(treeView1.SelectedNode.Parent.Text) + "]";
						nodeToExplode = MyDocXML.SelectSingleNode(xPath);
						// The leading dot limits the page search to the chapter found above.
						xPath = ".//Page[attribute::PageName = " + DocManageXMLHandler.XPathLiteral(treeView1.SelectedNode.Text) + "]";
						XmlNode PageToexplode = nodeToExplode.SelectSingleNode(xPath);
						ExplodedNode.NodeToExplode = PageToexplode;
						break;
					case 9 :
						//Chapter
						xPath = "//Book/Chapter[attribute::ChapterName = " + DocManageXMLHandler.XPathLiteral(treeView1.SelectedNode.Text) + "]";
						nodeToExplode = MyDocXML.SelectSingleNode(xPath);
						ExplodedNode.NodeToExplode = nodeToExplode;
						break;
				}
				ExplodedNode.ShowDialog();
			}
			catch(Exception)
			{}
		}

		/// <summary>
		/// Looks up the chapter through PageNode, the last target of mnuPage_Click, and saves it in
		/// Exported under the selected node's caption.
		/// </summary>
		private void mnuExportChapter_Click(object sender, System.EventArgs e)
		{
			XmlDocument exportChap = new XmlDocument();
			XmlNode stripChap = DocManageXMLHandler.FindChapter(this.PageNode.Text);
			string thisDir = DocManageXMLHandler.AppPath;
			if (!Directory.Exists(thisDir + "\\Exported"))
			{
				Directory.CreateDirectory(thisDir + "\\Exported");
			}
			if (stripChap != null)
			{					
				// ImportNode with true copies the chapter and all its pages into the new document,
				// where it becomes the root.
				XmlNode chapExplode = exportChap.ImportNode(stripChap,true);
				exportChap.AppendChild(chapExplode);						
				string saveFile = thisDir + "\\Exported\\" + this.treeView1.SelectedNode.Text + ".xml";
				exportChap.Save(saveFile);
			}
			else
			{
				MessageBox.Show(this,"Please select a Chapter","Error",MessageBoxButtons.OK,MessageBoxIcon.Information,MessageBoxDefaultButton.Button1);
			}
		}

		/// <summary>
		/// Writes the selected book or chapter to AppPath\Exported as a standalone XML file named
		/// after the node text. mnuImport_Click reads such files back.
		/// </summary>
		private void mnuBookExport_Click(object sender, System.EventArgs e)
		{
			XmlDocument exportChap = new XmlDocument();
			XmlNode stripChap = null;

			TreeNode workNode = this.treeView1.SelectedNode;

			
			string thisDir = DocManageXMLHandler.AppPath;
			if (!Directory.Exists(thisDir + "\\Exported"))
			{
				Directory.CreateDirectory(thisDir + "\\Exported");
			}
			// Only a book (image 1 or 10) or a chapter (image 2 or 9) can be exported. Other types
			// fall through to the message.
			switch (workNode.ImageIndex)
			{
				case 1 :
				case 10 :
					stripChap = DocManageXMLHandler.FindBook(workNode.Text);
					break;

				case 2 :
				case 9 :
					stripChap = DocManageXMLHandler.FindChapter(workNode.Text);
					break;

			}
			if (stripChap != null)
			{					
				XmlNode chapExplode = exportChap.ImportNode(stripChap,true);
				exportChap.AppendChild(chapExplode);						
				string saveFile = thisDir + "\\Exported\\" + workNode.Text + ".xml";
				exportChap.Save(saveFile);
			}
			else
			{
				MessageBox.Show(this,"Please select a Chapter","Error",MessageBoxButtons.OK,MessageBoxIcon.Information,MessageBoxDefaultButton.Button1);
			}
		}

		/// <summary>
		/// Reads an exported file and grafts it into both the tree and the XML; the tree is updated
		/// before the XML. A Book root is accepted only when the All Books root is selected. A
		/// Chapter root goes into the book named by the selection, and any failure there shows the
		/// Wrong Type message.
		/// </summary>
		private void mnuImport_Click(object sender, System.EventArgs e)
		{
			string SavePath = DocManageXMLHandler.AppPath + "\\DocManage.idm"; 
			XmlDocument importDoc = new XmlDocument();
			string thisDir = DocManageXMLHandler.AppPath;
			if (!Directory.Exists(thisDir + "\\Exported"))
			{
				Directory.CreateDirectory(thisDir + "\\Exported");
			}

			openFileDialog1.DefaultExt = ".xml";
			openFileDialog1.InitialDirectory = thisDir + "\\Exported";

			if (openFileDialog1.ShowDialog() == DialogResult.OK)
			{
				FileName = openFileDialog1.FileName;
				importDoc.Load(FileName);

				TreeNode Book_To_Import_To = treeView1.SelectedNode;
				if (importDoc.DocumentElement.Name == "Book")
				{
					if (Book_To_Import_To.Text == "All Books")
					{
						LoadBookNodes(Book_To_Import_To,importDoc);
						XmlNode ImportBook = MyDocXML.SelectSingleNode("//Books");
						XmlNode NodeForAdd = importDoc.FirstChild;
						// Nodes of importDoc belong to another XmlDocument and cannot be appended
						// to MyDocXML as they are. The node appended here comes from
						// CreateNewBook.
						ImportBook.AppendChild(DocManageXMLHandler.CreateNewBook(NodeForAdd));
						MyDocXML.Save(SavePath);
					}
					else
					{
					MessageBox.Show("Wrong type to import into","Wrong Type",MessageBoxButtons.OK,MessageBoxIcon.Error);
					}
				}
				else
				{
					
					if (importDoc.DocumentElement.Name == "Chapter")
					{						
						try
						{
							LoadChapterNodes(Book_To_Import_To,importDoc);
							XmlNode ImportChapter = DocManageXMLHandler.FindBook(Book_To_Import_To.Text);
							XmlNode NodeForAdd1 = importDoc.FirstChild;
							ImportChapter.AppendChild(DocManageXMLHandler.CreateNewChapter(NodeForAdd1));
							MyDocXML.Save(SavePath);
						}
						catch(Exception)
						{
							MessageBox.Show("Wrong type to import into","Wrong Type",MessageBoxButtons.OK,MessageBoxIcon.Error);
						}
					}
					else

					{
						MessageBox.Show("Wrong type to import into","Wrong Type",MessageBoxButtons.OK,MessageBoxIcon.Error);
					}

				}					
			}
		}

		/// <summary>
		/// Points the Books cursor at a fresh node first. walkTree visits only the imported root's
		/// descendants, so the chapters and pages hang on that node.
		/// </summary>
		private bool  LoadBookNodes(TreeNode currnode,XmlDocument NodeToImport)
		{
			this.Books = new TreeNode(NodeToImport.DocumentElement.Attributes[0].Value,1,1);
			walkTree(NodeToImport.DocumentElement);
			All_Documents.Nodes.Add(Books);
			return true;
		}
		/// <summary>
		/// Points the Chapters cursor at a fresh node so the imported pages attach to it, then
		/// hangs it on the selected book.
		/// </summary>
		private bool  LoadChapterNodes(TreeNode currnode,XmlDocument NodeToImport)
		{
			this.Chapters = new TreeNode(NodeToImport.DocumentElement.Attributes[0].Value,2,2);
			walkTree(NodeToImport.DocumentElement);
			currnode.Nodes.Add(Chapters);
			return true;
		}

		/// <summary>
		/// Stores a user-named item as a new attribute on the chapter named by the selection, then
		/// saves. The node switches to icon 9, the icon ElementNodeHandler gives such chapters on
		/// reload; its selected icon is left as it was.
		/// </summary>
		private void mnuInfo_Click(object sender, System.EventArgs e)
		{
			AttribForm newAttribform = new AttribForm();
			if (newAttribform.ShowDialog() == DialogResult.OK)
			{
				string Att_Name = newAttribform.InfoName;
				string Att_Info = newAttribform.ActualInfo;
				TreeNode SelectedNode = treeView1.SelectedNode;
				string xPath = "//Book/Chapter[attribute::ChapterName = " + DocManageXMLHandler.XPathLiteral(treeView1.SelectedNode.Text) + "]";
				XmlNode FindNode = MyDocXML.SelectSingleNode(xPath);
				XmlAttribute NewAttrib = MyDocXML.CreateAttribute(Att_Name);
				NewAttrib.InnerText = Att_Info;
				FindNode.Attributes.Append(NewAttrib);
				SelectedNode.ImageIndex = 9;
				mnuSave_Click(sender,e);
			}
		}

		private void mnuInformation_Click(object sender, System.EventArgs e)
		{
			// Lists the selected chapter's attributes in ListOfDocs with InfoOn set.
			XmlNode ChapToHaveAttribDisplayed = DocManageXMLHandler.FindChapter(this.treeView1.SelectedNode.Text); 
			ListOfDocs thisList = new ListOfDocs();		
			thisList.Text = "Information";
			thisList.Column1Heading = "Information Name";
			thisList.Column2Heading = "Actual Information";
			thisList.InfoOn = true;
			thisList.NodeToExplode = ChapToHaveAttribDisplayed;
			thisList.ShowDialog();
			return;
		}

		/// <summary>
		/// Replaces each run of spaces with one underscore. My  new doc splits into My, empty, new
		/// and doc, and skipping the empty part gives My_new_doc. A leading space gives a leading
		/// underscore, so " a" becomes "_a".
		/// </summary>
		private void ChangeToPipe(ref string ValueToChange)
		{
			string retString="";
			char [] splitChar =" ".ToCharArray();
			string [] strSplitString = ValueToChange.Split(splitChar);
			retString = strSplitString[0];
			for(int counter=1;counter<strSplitString.Length;counter++)
			{
				if (strSplitString[counter].Trim().Length != 0)
				{
					retString = retString + "_" + strSplitString[counter];
				}
			}
			ValueToChange = retString;
		}
		/// <summary>
		/// Rebuilds the context menu and sets the main menu entries to fit the selection. It
		/// switches on treeView1.SelectedNode rather than on its argument. mnuAdd.MenuItems 0 to 3
		/// are Book, Chapter, Page and Information, and the Hid items share handlers with those
		/// entries.
		/// </summary>
		private void SetUpMenus(TreeNode SelectedNode)
		{
			switch(treeView1.SelectedNode.ImageIndex)
			{
				case 0 : //Top Node
					popUpMenu.MenuItems.Clear();
					popUpMenu.MenuItems.Add(this.mnuCatagoryHid);
					this.mnuPage.Enabled = false;
					this.mnuChapter.Enabled = false;
					this.mnuAdd.MenuItems[0].Enabled = true;
					this.mnuInfo.Enabled = false;
					this.mnuChapter.Enabled = false;
					popUpMenu.MenuItems.Add(this.mnuSep);
					break;
				case 1 :
					popUpMenu.MenuItems.Clear();
					this.mnuChapter.Enabled = true;
					this.mnuAdd.MenuItems[0].Enabled = false;
					this.mnuAdd.MenuItems[1].Enabled = true;
					this.mnuPage.Enabled = false;
					this.mnuCatagory.Enabled = false;
					popUpMenu.MenuItems.Add(this.mnuSep);
					popUpMenu.MenuItems.Add(this.mnuDelete);
					// Adding stays disabled while CurrentDoc is null, since btnAdd_Click stores
					// CurrentDoc in each new page.
					if (CurrentDoc == null)
					{
						toolBar1.Buttons[2].Enabled = false;
						this.mnuChapter.Enabled = false;

					}
					else
					{
						this.mnuChapter.Enabled = true;
						popUpMenu.MenuItems.Add(this.mnuChapterHid);
					}
					break;
				case 2 :
					popUpMenu.MenuItems.Clear();
					this.mnuAdd.MenuItems[2].Enabled = true;
					this.mnuPage.Enabled = true;
					this.mnuChapter.Enabled = false;
					this.mnuCatagory.Enabled = false;
					this.mnuInfo.Enabled = true;
					popUpMenu.MenuItems.Add(this.mnuSep);
					popUpMenu.MenuItems.Add(this.mnuDelete);
					popUpMenu.MenuItems.Add(this.mnuOpenDoc);
					if (CurrentDoc == null)
					{
						toolBar1.Buttons[3].Enabled = false;
						this.mnuPage.Enabled = false;
					}
					else
					{
						this.mnuPage.Enabled = true;
						popUpMenu.MenuItems.Add(this.mnuPageHid);
					}
					break;
				case 3 :
					popUpMenu.MenuItems.Clear();
					popUpMenu.MenuItems.Add(this.mnuDelete);
					popUpMenu.MenuItems.Add(this.mnuOpenDoc);
					this.mnuInfo.Enabled = false;
					this.mnuPage.Enabled = false;
					this.mnuAdd.MenuItems[3].Enabled = false;
					this.mnuAdd.MenuItems[2].Enabled = false;
					this.ttbPage.Enabled = false;
					break;
				case 9 :
					popUpMenu.MenuItems.Clear();
					popUpMenu.MenuItems.Add(this.mnuPageHid);
					this.mnuAdd.MenuItems[2].Enabled = true;
					this.mnuPage.Enabled = true;
					this.mnuChapter.Enabled = false;
					this.mnuCatagory.Enabled = false;
					popUpMenu.MenuItems.Add(this.mnuSep);
					popUpMenu.MenuItems.Add(this.mnuDelete);
					popUpMenu.MenuItems.Add(this.mnuOpenDoc);
					this.mnuAdd.MenuItems[2].Enabled = false;
					if (CurrentDoc == null)
					{
						this.mnuPage.Enabled = false;
					}
					else
					{
						this.mnuPage.Enabled = true;
					}
					break;
				case 10 :
					popUpMenu.MenuItems.Clear();
					popUpMenu.MenuItems.Add(this.mnuChapterHid);
					this.mnuChapter.Enabled = true;
					this.mnuAdd.MenuItems[0].Enabled = false;
					this.mnuAdd.MenuItems[1].Enabled = true;
					this.mnuPage.Enabled = false;
					this.mnuCatagory.Enabled = false;
					popUpMenu.MenuItems.Add(this.mnuSep);
					popUpMenu.MenuItems.Add(this.mnuDelete);
					if (CurrentDoc == null)
					{
						this.mnuChapter.Enabled = false;

					}
					else
					{
						this.mnuChapter.Enabled = true;
					}
					break;
				// Other icons, such as 4 for years, leave the menus as they were.
				default :
					return;
			}
		}

		private void mnuOpenWordDoc_Click(object sender, System.EventArgs e)
		{
			OpenWordDoc();
		}

		private void mnuOpenControlDoc_Click(object sender, System.EventArgs e)
		{
			return;
		}

		private void DocManager_Resize(object sender, System.EventArgs e)
		{
			return;
		}

		private void mnuExit_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		private void mnuLicensing_Click(object sender, System.EventArgs e)
		{
			this.The_licensing = null;
			this.The_licensing = new Licensing();
			XmlNode DocManageRoot = MyDocXML.ChildNodes[1];
			XmlNode root = DocManageRoot.FirstChild;
			// Remaining uses are 30 minus how far v is above 432, e.g. a v of 440 gives 30 - 8 =
			// 22.
			string usage = Convert.ToString(30 - (Convert.ToInt32(root.Attributes["v"].Value) - 432));
			this.The_licensing.UsesRemaining = usage;
			this.The_licensing.PassingLicense = this.PassingLicense;
			string licPath = DocManageXMLHandler.AppPath + "\\DocManager.lic";
			this.The_licensing.LicensePath = licPath;
			this.The_licensing.Show();
		}

		private void treeView1_BeforeExpand(object sender, System.Windows.Forms.TreeViewCancelEventArgs e)
		{
			// Books switch between icon 10 when collapsed and 1 when expanded, so code that
			// matches books has to accept both.
			if (e.Node.ImageIndex == 10)
			{
				e.Node.ImageIndex = 1;
				e.Node.SelectedImageIndex = 1;
			}
		}

		private void treeView1_BeforeCollapse(object sender, System.Windows.Forms.TreeViewCancelEventArgs e)
		{
			if (e.Node.ImageIndex == 1)
			{
				e.Node.ImageIndex = 10;
				e.Node.SelectedImageIndex = 10;
			}
		}

		private void treeView1_BeforeSelect(object sender, System.Windows.Forms.TreeViewCancelEventArgs e)
		{
			// Toolbar button 2 (add chapter) is enabled for books, and button 3 (add page) for
			// chapters and pages.
			switch(e.Node.ImageIndex)
			{
				
				case 0 :
					this.toolBar1.Buttons[3].Enabled = false;
					this.toolBar1.Buttons[2].Enabled = false;
					break;
				case 1 :
					this.toolBar1.Buttons[3].Enabled = false;
					this.toolBar1.Buttons[2].Enabled = true;
					break;

				case 2 : 
				case 9 :
					this.toolBar1.Buttons[3].Enabled = true;
					this.toolBar1.Buttons[2].Enabled = false;
					break;
				case 3 :
					this.toolBar1.Buttons[3].Enabled = true;
					this.toolBar1.Buttons[2].Enabled = false;
					break;
				case 10 :
					this.toolBar1.Buttons[3].Enabled = false;
					this.toolBar1.Buttons[2].Enabled = true;
					break;
			}
		}

		private void treeView1_MouseHover(object sender, System.EventArgs e)
		{
		}

		private void treeView1_TextChanged(object sender, System.EventArgs e)
		{
			// Looks up the book under the caption captured at the last click.
			XmlNode changeAttrib = DocManageXMLHandler.FindBook(this.Current_Selected_Node_Text);
			changeAttrib.Value = this.Current_Selected_Node_Text;
		}

		private void treeView1_Click(object sender, System.EventArgs e)
		{
			// The caption is kept so the rename and label-edit handlers can find the XML node by
			// its old name.
			this.Current_Selected_Node_Text = treeView1.SelectedNode.Text;
			SetUpMenus(treeView1.SelectedNode);
			// Only nodes built as pages carry a Tag; other nodes leave the current page values
			// unchanged.
			string Node_Tag = (string)treeView1.SelectedNode.Tag;
			if (Node_Tag != null)
			{
				string[] splitPath = Node_Tag.Split(';');
				this.CurrentBookMark = splitPath[1];
				this.CurrentBookLoc = splitPath[0];
			}
			return;
			
		}

		/// <summary>
		/// Writes an inline label edit into the first attribute of the book or chapter found under
		/// the old caption. Root and page edits are not stored, and an empty label cancels the
		/// edit. Label is null when an edit ends without change, and the resulting exception is
		/// dropped by the empty catch.
		/// </summary>
		private void treeView1_AfterLabelEdit(object sender, System.Windows.Forms.NodeLabelEditEventArgs e)
		{
			XmlNode selectedNode = null;
			switch (treeView1.SelectedNode.ImageIndex)
			{
				case 1 :
				case 10 :
					selectedNode = DocManageXMLHandler.FindBook(this.Current_Selected_Node_Text);
					break;
				case 2 :
				case 9 :
					selectedNode = DocManageXMLHandler.FindChapter(this.Current_Selected_Node_Text);
					break;
				case 3 :
					break;
			}
			
			try
			{
				if ((treeView1.SelectedNode.ImageIndex != 0) && (treeView1.SelectedNode.ImageIndex != 3))
				{
					if (e.Label.Length != 0) 
					{						
						selectedNode.Attributes[0].Value = e.Label;
					}
					else
					{
						e.CancelEdit = true;
					}
				}
			}
			catch (Exception)
			{
			}
			
			
		}

		

		



		private void treeView1_AfterSelect(object sender, System.Windows.Forms.TreeViewEventArgs e)
		{
			// Does the same work as treeView1_Click, so keyboard selection also updates the menus
			// and page values.
			SetUpMenus(treeView1.SelectedNode);
			string Node_Tag = (string)treeView1.SelectedNode.Tag;
			if (Node_Tag != null)
			{
				string[] splitPath = Node_Tag.Split(';');
				this.CurrentBookMark = splitPath[1];
				this.CurrentBookLoc = splitPath[0];
			}
		}

		/// <summary>
		/// Shows a wait cursor while the page's document and bookmark are opened, then puts the
		/// current document in the title.
		/// </summary>
		private void treeView1_DoubleClick(object sender, System.EventArgs e)
		{
			this.Cursor = Cursors.WaitCursor;	
			OpenPageDoc();
			this.Cursor = Cursors.Arrow;
			this.Text = "Document Manager - " + WordManager.CurrentDocument;
		}



		/// <summary>
		/// Converts the last three characters of the upper-cased machine name to their character
		/// codes. For names shorter than three characters, values from a Random with the fixed seed
		/// 9, which repeat from run to run, are added to the codes of J, R and T.
		/// </summary>
		private void GetKeyChars(ref long fstChar, ref long sndChar,  ref long thrChar)
		{
			Random rnd = new Random(9);
			string strComp = Environment.MachineName.ToUpper();
			if (strComp.Length < 3)
			{
				fstChar = Convert.ToChar("J") + rnd.Next();
				sndChar = Convert.ToChar("R") + rnd.Next();
				thrChar = Convert.ToChar("T") + rnd.Next();
			}
			else
			{
				fstChar = Convert.ToChar(strComp.Substring(strComp.Length - 3,1));
				sndChar = Convert.ToChar(strComp.Substring(strComp.Length - 2,1));
				thrChar = Convert.ToChar(strComp.Substring(strComp.Length - 1,1));
			}
		}

		private void button1_Click(object sender, System.EventArgs e)
		{
			// Clears the bookmarks through WordManager; the button stays hidden until
			// statusBar1_MouseDown shows it.
			WordManager.Clear_BookMarks();
		}

		private void statusBar1_PanelClick(object sender, System.Windows.Forms.StatusBarPanelClickEventArgs e)
		{
		}

		private void statusBar1_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			// A right mouse button press reveals the hidden button1.
			if (e.Button.ToString() == "Right")
			{
				this.button1.Visible = true;
			}
		}

	
		/// <summary>
		/// Copies a node's new caption into the first attribute (BookName or ChapterName) of the
		/// element found under the old caption in Current_Selected_Node_Text. Root and page nodes
		/// and empty names are left alone, and a failed lookup ends in the empty catch.
		/// </summary>
		private void reName_Node(TreeNode sender)
		{

			XmlNode changeAttrib = null;
			switch (treeView1.SelectedNode.ImageIndex)
			{
				case 1 :
				case 10 :
					changeAttrib = DocManageXMLHandler.FindBook(this.Current_Selected_Node_Text);
					break;
				case 2 :
				case 9 :
					changeAttrib = DocManageXMLHandler.FindChapter(this.Current_Selected_Node_Text);
					break;
				case 3 :
					break;
			}
			
			try
			{
				if ((treeView1.SelectedNode.ImageIndex != 0) && (treeView1.SelectedNode.ImageIndex != 3) && (sender.Text.Length !=0))
				{
					changeAttrib.Attributes[0].Value = sender.Text;
				}
					
			}
			catch (Exception)
			{
			}
		}
	}
}
