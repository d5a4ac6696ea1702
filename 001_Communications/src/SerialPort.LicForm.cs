/*
 * Draws an etched horizontal separator: a one-pixel picture box docked at the top supplies the
 * width, and the paint handler draws a dark line and a light line just beneath it.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

class SeparatorControl : UserControl
{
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

    public SeparatorControl()
    {
        InitializeComponent();
    }

    #region Component Designer generated code
	
    private PictureBox pictureBox1;

    private void InitializeComponent()
    {
        this.pictureBox1 = new PictureBox();
        this.pictureBox1.Dock = DockStyle.Top;
        this.pictureBox1.Height = 1;
        this.Controls.Add(this.pictureBox1);
        this.Paint += new PaintEventHandler(this.OnPaint);
        this.Height = 4;
    }

    #endregion

    /// <summary>
    /// The lines sit at the box height and one pixel below it, spanning the box width read at each
    /// paint; the 4-pixel control height leaves room for both.
    /// </summary>
    private void OnPaint(object sender, System.Windows.Forms.PaintEventArgs e)
    {
        e.Graphics.DrawLine(
            SystemPens.ControlDark,
            0, 
            this.pictureBox1.Height, 
            this.pictureBox1.Width,
            this.pictureBox1.Height);

        e.Graphics.DrawLine(
            SystemPens.ControlLightLight,
            0, 
            this.pictureBox1.Height + 1, 
            this.pictureBox1.Width,
            this.pictureBox1.Height + 1);
   
    }

}
