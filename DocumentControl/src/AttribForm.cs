/*
 * Collects a name and a value in two text boxes. The OK click handler copies both into private
 * fields, and read-only properties expose them after ShowDialog returns. mnuInfo_Click uses
 * InfoName as the attribute name on the selected chapter and ActualInfo as its value. Cancel skips
 * the copy.
 */
namespace DocumentControl
{
	using System;
	using System.Windows.Forms;

	/// <summary>
	/// Asks for the name of a piece of information and its value. ShowDialog answers
	/// DialogResult.OK on OK, and InfoName and ActualInfo then hold the two.
	/// </summary>
	public class AttribForm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label lblName;
		private System.Windows.Forms.TextBox txtName;
		private System.Windows.Forms.Label lblInfo;
		private System.Windows.Forms.TextBox txtInfo;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// Set only by btnOK_Click, so it stays null after Cancel.
		/// </summary>
		private string infoName;
		private string actualInfo;

		public AttribForm()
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
			this.lblName = new System.Windows.Forms.Label();
			this.txtName = new System.Windows.Forms.TextBox();
			this.lblInfo = new System.Windows.Forms.Label();
			this.txtInfo = new System.Windows.Forms.TextBox();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// lblName
			// 
			this.lblName.Location = new System.Drawing.Point(8, 8);
			this.lblName.Name = "lblName";
			this.lblName.Size = new System.Drawing.Size(272, 16);
			this.lblName.TabIndex = 0;
			this.lblName.Text = "Information Name";
			// 
			// txtName
			// 
			this.txtName.Location = new System.Drawing.Point(8, 24);
			this.txtName.Name = "txtName";
			this.txtName.Size = new System.Drawing.Size(272, 20);
			this.txtName.TabIndex = 1;
			this.txtName.Text = "";
			// 
			// lblInfo
			// 
			this.lblInfo.Location = new System.Drawing.Point(8, 52);
			this.lblInfo.Name = "lblInfo";
			this.lblInfo.Size = new System.Drawing.Size(272, 16);
			this.lblInfo.TabIndex = 2;
			this.lblInfo.Text = "Actual Information";
			// 
			// txtInfo
			// 
			this.txtInfo.Location = new System.Drawing.Point(8, 68);
			this.txtInfo.Name = "txtInfo";
			this.txtInfo.Size = new System.Drawing.Size(272, 20);
			this.txtInfo.TabIndex = 3;
			this.txtInfo.Text = "";
			// 
			// btnOK
			// 
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOK.Location = new System.Drawing.Point(120, 100);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 4;
			this.btnOK.Text = "OK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(205, 100);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 5;
			this.btnCancel.Text = "Cancel";
			// 
			// AttribForm
			// 
			this.AcceptButton = this.btnOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(288, 132);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.txtInfo);
			this.Controls.Add(this.lblInfo);
			this.Controls.Add(this.txtName);
			this.Controls.Add(this.lblName);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "AttribForm";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Information";
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// The name of the information
		/// </summary>
		public string InfoName
		{
			get
			{
				return this.infoName;
			}
		}

		/// <summary>
		/// The information itself
		/// </summary>
		public string ActualInfo
		{
			get
			{
				return this.actualInfo;
			}
		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			// Runs before ShowDialog returns OK, whether the button is clicked or Enter is pressed
			// through AcceptButton. The form closes through btnOK's DialogResult.
			this.infoName = this.txtName.Text;
			this.actualInfo = this.txtInfo.Text;
		}
	}
}
