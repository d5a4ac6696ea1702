using System;
using System.Diagnostics;
using System.ComponentModel;
using System.Windows.Forms;

/// <summary>
/// The trial notice form.
/// </summary>
partial class TrialNoticeForm : System.Windows.Forms.Form
{
	#region some random fields
	private SeparatorControl splitLine1;
	private System.Windows.Forms.ProgressBar progressBar1;
	private System.Windows.Forms.Label labelName;
	private System.Windows.Forms.Label labelCopyright;
	private System.Windows.Forms.Button buttonOK;
	string licChecker;
	string freeMonths;
	private System.Windows.Forms.Label labelTime;
	string prodID;
	int lapsedDays;
	private System.Windows.Forms.LinkLabel linkWww;
	#endregion

	#region Cool dispose logic (Razor7)

	/// <summary>
	/// Required designer variable.
	/// </summary>
	private System.ComponentModel.Container components = null;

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
	#endregion

	/// <summary>
	/// Handles when the button "continue" is clicked by the user.
	/// </summary>
	private void OnOkClicked(object seder, System.EventArgs e)
	{
		this.DialogResult = DialogResult.OK;
		this.Close();
	}

	/// <summary>
	/// Handles when the button "buy" is clicked by the user.
	/// </summary>
	private void OnNoClicked(object seder, System.EventArgs e)
	{
		this.DialogResult = DialogResult.Cancel;
		this.Close();
	}

	private void OnTimerTick(object sender, System.EventArgs e)
	{
		foreach(Control ctl in Controls)
		{
			ctl.Text = ctl.Text.Replace(@"%lefttime", licChecker).
				Replace(@"%prodid", prodID).
				Replace(@"%months", freeMonths);
		}

		this.progressBar1.Maximum = 15;
		this.progressBar1.Minimum = 0;

		if (lapsedDays > 15 || lapsedDays < 0)
			progressBar1.Value = 0;
		else
			progressBar1.Value = 15 - lapsedDays;

		if (lapsedDays == 0)
		{
			labelTime.Text = LeftDaysText;
		}
		else if (lapsedDays == 1)
		{
			labelTime.Text = ExpirationText;
		}
		else
		{
			labelTime.Text = string.Format(pleasePayWithinXDays,
				lapsedDays);
		}
	}
	/// <summary>
	/// Handles the web site link clicked .
	/// </summary>
	private void OnWwwClicked(object sender,
		System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
	{
		Process.Start("http://www.vendor.example");
	}
}
