using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Windows.Forms;

/// <summary>
/// Plays the user at the screen: clicks the button named in Answer on each trial notice shown.
/// </summary>
static class User
{
	public static volatile string Answer = "Continue";
	public static int NoticesSeen;
	private static readonly HashSet<Form> answered = new HashSet<Form>();
	private static Thread thread;

	public static void Start()
	{
		if (thread != null)
			return;
		thread = new Thread(delegate ()
		{
			while (true)
			{
				try
				{
					foreach (Form form in Application.OpenForms.Cast<Form>().ToArray())
					{
						if (form.GetType().Name != "TrialNoticeForm" || !form.Visible || answered.Contains(form))
							continue;
						Button button = form.Controls.OfType<Button>().First(b => b.Text == Answer);
						answered.Add(form);
						Interlocked.Increment(ref NoticesSeen);
						form.BeginInvoke(new MethodInvoker(button.PerformClick));
					}
				}
				catch (InvalidOperationException)
				{
					// The list of forms changed while it was read: look again.
				}
				Thread.Sleep(100);
			}
		});
		thread.IsBackground = true;
		thread.Start();
	}
}
