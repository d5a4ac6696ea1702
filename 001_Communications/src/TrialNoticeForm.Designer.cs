using System.Drawing;
using System.Windows.Forms;

partial class TrialNoticeForm
{
	private const string LeftDaysText = "The trial period is over.";
	private const string ExpirationText = "This is the last day of the trial period.";
	private const string pleasePayWithinXDays = "{0} days are left in the trial period.";

	private Button buttonBuy;
	private Timer timer;

	/// <summary>
	/// The notice for a product running without a licence; daysLeft is shown as the days left.
	/// </summary>
	public TrialNoticeForm(string productId, int daysLeft)
	{
		prodID = productId;
		lapsedDays = daysLeft;
		licChecker = daysLeft.ToString();
		InitializeComponent();
	}

	private void InitializeComponent()
	{
		this.components = new System.ComponentModel.Container();
		this.labelName = new Label();
		this.labelCopyright = new Label();
		this.splitLine1 = new SeparatorControl();
		this.labelTime = new Label();
		this.progressBar1 = new ProgressBar();
		this.linkWww = new LinkLabel();
		this.buttonOK = new Button();
		this.buttonBuy = new Button();
		this.timer = new Timer(this.components);

		this.labelName.Font = new Font(FontFamily.GenericSansSerif, 10F, FontStyle.Bold);
		this.labelName.Location = new Point(12, 12);
		this.labelName.Size = new Size(336, 20);
		this.labelName.Text = "%prodid - trial version";

		this.labelCopyright.Location = new Point(12, 36);
		this.labelCopyright.Size = new Size(336, 20);
		this.labelCopyright.Text = "This copy of %prodid is not licensed.";

		this.splitLine1.Location = new Point(12, 60);
		this.splitLine1.Size = new Size(336, 4);

		this.labelTime.Location = new Point(12, 72);
		this.labelTime.Size = new Size(336, 20);

		this.progressBar1.Location = new Point(12, 96);
		this.progressBar1.Size = new Size(336, 16);

		this.linkWww.Location = new Point(12, 120);
		this.linkWww.Size = new Size(336, 20);
		this.linkWww.Text = "Buy a licence on the web site";
		this.linkWww.LinkClicked += new LinkLabelLinkClickedEventHandler(this.OnWwwClicked);

		this.buttonOK.Location = new Point(192, 148);
		this.buttonOK.Size = new Size(75, 24);
		this.buttonOK.Text = "Continue";
		this.buttonOK.Click += new System.EventHandler(this.OnOkClicked);

		this.buttonBuy.Location = new Point(273, 148);
		this.buttonBuy.Size = new Size(75, 24);
		this.buttonBuy.Text = "Buy";
		this.buttonBuy.Click += new System.EventHandler(this.OnNoClicked);

		this.timer.Interval = 100;
		this.timer.Enabled = true;
		this.timer.Tick += new System.EventHandler(this.OnTimerTick);

		this.AcceptButton = this.buttonOK;
		this.ClientSize = new Size(360, 184);
		this.Controls.AddRange(new Control[] {
			this.labelName, this.labelCopyright, this.splitLine1, this.labelTime,
			this.progressBar1, this.linkWww, this.buttonOK, this.buttonBuy });
		this.FormBorderStyle = FormBorderStyle.FixedDialog;
		this.MaximizeBox = false;
		this.MinimizeBox = false;
		this.StartPosition = FormStartPosition.CenterScreen;
		this.Text = "Trial notice";
	}
}
