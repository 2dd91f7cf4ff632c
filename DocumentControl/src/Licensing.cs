/*
 * Shows a trial licence dialog. The caller sets UsesRemaining, PassingLicense and LicensePath
 * before showing it. Licensing_Load copies them into the labels and the read-only code box. Save
 * writes whatever is in the licence box to LicensePath and closes, while Close leaves the file
 * untouched. The three values are plain strings held in fields and read only at load time.
 */
namespace DocumentControl
{
	using System;
	using System.IO;
	using System.Windows.Forms;

	/// <summary>
	/// Tells how many trial uses remain and the code to send for a licence, and saves the
	/// licence that the user types into the file at LicensePath.
	/// </summary>
	public class Licensing : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label lblUses;
		private System.Windows.Forms.Label lblCode;
		private System.Windows.Forms.TextBox txtCode;
		private System.Windows.Forms.Label lblLicense;
		private System.Windows.Forms.TextBox txtLicense;
		private System.Windows.Forms.Button btnSave;
		private System.Windows.Forms.Button btnClose;
		private System.ComponentModel.Container components = null;
		private string usesRemaining;
		private string passingLicense;
		private string licensePath;

		public Licensing()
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
			this.lblUses = new System.Windows.Forms.Label();
			this.lblCode = new System.Windows.Forms.Label();
			this.txtCode = new System.Windows.Forms.TextBox();
			this.lblLicense = new System.Windows.Forms.Label();
			this.txtLicense = new System.Windows.Forms.TextBox();
			this.btnSave = new System.Windows.Forms.Button();
			this.btnClose = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// lblUses
			// 
			this.lblUses.Location = new System.Drawing.Point(8, 8);
			this.lblUses.Name = "lblUses";
			this.lblUses.Size = new System.Drawing.Size(376, 16);
			this.lblUses.TabIndex = 0;
			// 
			// lblCode
			// 
			this.lblCode.Location = new System.Drawing.Point(8, 32);
			this.lblCode.Name = "lblCode";
			this.lblCode.Size = new System.Drawing.Size(376, 16);
			this.lblCode.TabIndex = 1;
			this.lblCode.Text = "Send this code to obtain a licence:";
			// 
			// txtCode
			// 
			this.txtCode.Location = new System.Drawing.Point(8, 48);
			this.txtCode.Name = "txtCode";
			this.txtCode.ReadOnly = true;
			this.txtCode.Size = new System.Drawing.Size(376, 20);
			this.txtCode.TabIndex = 2;
			this.txtCode.Text = "";
			// 
			// lblLicense
			// 
			this.lblLicense.Location = new System.Drawing.Point(8, 76);
			this.lblLicense.Name = "lblLicense";
			this.lblLicense.Size = new System.Drawing.Size(376, 32);
			this.lblLicense.TabIndex = 3;
			// 
			// txtLicense
			// 
			this.txtLicense.Location = new System.Drawing.Point(8, 112);
			this.txtLicense.Name = "txtLicense";
			this.txtLicense.Size = new System.Drawing.Size(376, 20);
			this.txtLicense.TabIndex = 4;
			this.txtLicense.Text = "";
			// 
			// btnSave
			// 
			this.btnSave.Location = new System.Drawing.Point(224, 144);
			this.btnSave.Name = "btnSave";
			this.btnSave.TabIndex = 5;
			this.btnSave.Text = "Save";
			this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
			// 
			// btnClose
			// 
			this.btnClose.Location = new System.Drawing.Point(309, 144);
			this.btnClose.Name = "btnClose";
			this.btnClose.TabIndex = 6;
			this.btnClose.Text = "Close";
			this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
			// 
			// Licensing
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(392, 176);
			this.Controls.Add(this.btnClose);
			this.Controls.Add(this.btnSave);
			this.Controls.Add(this.txtLicense);
			this.Controls.Add(this.lblLicense);
			this.Controls.Add(this.txtCode);
			this.Controls.Add(this.lblCode);
			this.Controls.Add(this.lblUses);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "Licensing";
			this.Text = "Licensing";
			this.Load += new System.EventHandler(this.Licensing_Load);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// The number of trial uses left
		/// </summary>
		public string UsesRemaining
		{
			get
			{
				return this.usesRemaining;
			}
			set
			{
				this.usesRemaining = value;
			}
		}

		/// <summary>
		/// The code the user sends to obtain a licence
		/// </summary>
		public string PassingLicense
		{
			get
			{
				return this.passingLicense;
			}
			set
			{
				this.passingLicense = value;
			}
		}

		/// <summary>
		/// The file the licence is saved to
		/// </summary>
		public string LicensePath
		{
			get
			{
				return this.licensePath;
			}
			set
			{
				this.licensePath = value;
			}
		}

		/// <summary>
		/// Runs when the form loads, so values set on the properties afterwards are not shown. A
		/// null value shows as nothing after the fixed text, since string concatenation treats null
		/// as empty.
		/// </summary>
		private void Licensing_Load(object sender, System.EventArgs e)
		{
			this.lblUses.Text = "Uses remaining: " + this.usesRemaining;
			this.txtCode.Text = this.passingLicense;
			this.lblLicense.Text = "Type the licence you were sent; it is saved to " + this.licensePath;
		}

		/// <summary>
		/// The StreamWriter constructor creates the file or overwrites it, so a saved licence
		/// replaces any earlier one. The text is written exactly as typed, with no trimming or
		/// check, and the dialog closes only after the writer is closed.
		/// </summary>
		private void btnSave_Click(object sender, System.EventArgs e)
		{
			StreamWriter licWriter = new StreamWriter(this.licensePath);
			licWriter.Write(this.txtLicense.Text);
			licWriter.Close();
			this.Close();
		}

		private void btnClose_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}
	}
}
