namespace DocumentControl
{
	using System;
	using System.Windows.Forms;

	/// <summary>
	/// A prompt: shows LableString above a box that starts with strTextInput. After ShowDialog,
	/// Answ is true and strInputData holds the typed text when OK was pressed.
	/// </summary>
	public class InBox : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label lblPrompt;
		private System.Windows.Forms.TextBox txtInput;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		private System.ComponentModel.Container components = null;
		private string lableString;
		private string textInput;
		private string inputData;
		private bool answ;

		public InBox()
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
			this.lblPrompt = new System.Windows.Forms.Label();
			this.txtInput = new System.Windows.Forms.TextBox();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// lblPrompt
			// 
			this.lblPrompt.Location = new System.Drawing.Point(8, 8);
			this.lblPrompt.Name = "lblPrompt";
			this.lblPrompt.Size = new System.Drawing.Size(272, 16);
			this.lblPrompt.TabIndex = 0;
			// 
			// txtInput
			// 
			this.txtInput.Location = new System.Drawing.Point(8, 32);
			this.txtInput.Name = "txtInput";
			this.txtInput.Size = new System.Drawing.Size(272, 20);
			this.txtInput.TabIndex = 1;
			this.txtInput.Text = "";
			// 
			// btnOK
			// 
			this.btnOK.Location = new System.Drawing.Point(120, 64);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 2;
			this.btnOK.Text = "OK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(205, 64);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 3;
			this.btnCancel.Text = "Cancel";
			// 
			// InBox
			// 
			this.AcceptButton = this.btnOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(288, 96);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.txtInput);
			this.Controls.Add(this.lblPrompt);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "InBox";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Document Manager";
			this.Load += new System.EventHandler(this.InBox_Load);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// The prompt shown above the box
		/// </summary>
		public string LableString
		{
			get
			{
				return this.lableString;
			}
			set
			{
				this.lableString = value;
			}
		}

		/// <summary>
		/// The text the box starts with
		/// </summary>
		public string strTextInput
		{
			get
			{
				return this.textInput;
			}
			set
			{
				this.textInput = value;
			}
		}

		/// <summary>
		/// The typed text; unset unless OK was pressed
		/// </summary>
		public string strInputData
		{
			get
			{
				return this.inputData;
			}
		}

		/// <summary>
		/// True when OK was pressed
		/// </summary>
		public bool Answ
		{
			get
			{
				return this.answ;
			}
		}

		private void InBox_Load(object sender, System.EventArgs e)
		{
			this.lblPrompt.Text = this.lableString;
			this.txtInput.Text = this.textInput;
		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			this.answ = true;
			this.inputData = this.txtInput.Text;
			this.DialogResult = DialogResult.OK;
		}
	}
}
