namespace DocumentControl
{
	using System;
	using System.Windows.Forms;
	using System.Xml;

	/// <summary>
	/// A two column list built from NodeToExplode when it shows. With InfoOn it lists the node's
	/// attributes, name and value; otherwise every Page below the node, its name and document.
	/// </summary>
	public class ListOfDocs : System.Windows.Forms.Form
	{
		private System.Windows.Forms.ListView lvwList;
		private System.Windows.Forms.ColumnHeader colFirst;
		private System.Windows.Forms.ColumnHeader colSecond;
		private System.ComponentModel.Container components = null;
		private XmlNode nodeToExplode;
		private bool infoOn;
		private string column1Heading = "Page Name";
		private string column2Heading = "Document Path";

		public ListOfDocs()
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
			this.lvwList = new System.Windows.Forms.ListView();
			this.colFirst = new System.Windows.Forms.ColumnHeader();
			this.colSecond = new System.Windows.Forms.ColumnHeader();
			this.SuspendLayout();
			// 
			// lvwList
			// 
			this.lvwList.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
																					  this.colFirst,
																					  this.colSecond});
			this.lvwList.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lvwList.FullRowSelect = true;
			this.lvwList.Name = "lvwList";
			this.lvwList.TabIndex = 0;
			this.lvwList.View = System.Windows.Forms.View.Details;
			// 
			// colFirst
			// 
			this.colFirst.Width = 150;
			// 
			// colSecond
			// 
			this.colSecond.Width = 300;
			// 
			// ListOfDocs
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(464, 246);
			this.Controls.Add(this.lvwList);
			this.Name = "ListOfDocs";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Documents";
			this.Load += new System.EventHandler(this.ListOfDocs_Load);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// The Book, Chapter or Page element whose contents are listed
		/// </summary>
		public XmlNode NodeToExplode
		{
			get
			{
				return this.nodeToExplode;
			}
			set
			{
				this.nodeToExplode = value;
			}
		}

		/// <summary>
		/// True to list the node's information instead of its documents
		/// </summary>
		public bool InfoOn
		{
			get
			{
				return this.infoOn;
			}
			set
			{
				this.infoOn = value;
			}
		}

		public string Column1Heading
		{
			get
			{
				return this.column1Heading;
			}
			set
			{
				this.column1Heading = value;
			}
		}

		public string Column2Heading
		{
			get
			{
				return this.column2Heading;
			}
			set
			{
				this.column2Heading = value;
			}
		}

		private void ListOfDocs_Load(object sender, System.EventArgs e)
		{
			this.colFirst.Text = this.column1Heading;
			this.colSecond.Text = this.column2Heading;
			if (this.nodeToExplode == null)
			{
				return;
			}
			if (this.infoOn)
			{
				foreach (XmlAttribute info in this.nodeToExplode.Attributes)
				{
					this.lvwList.Items.Add(new ListViewItem(new string[] {info.Name, info.Value}));
				}
			}
			else
			{
				foreach (XmlNode page in this.nodeToExplode.SelectNodes("descendant-or-self::Page"))
				{
					XmlNode docPath = page.SelectSingleNode("Document_Path");
					this.lvwList.Items.Add(new ListViewItem(new string[] {page.Attributes["PageName"].Value, docPath == null ? "" : docPath.InnerText}));
				}
			}
		}
	}
}
