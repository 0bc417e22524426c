using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Loader
{
    public partial class MainForm : Form
    {
        private Button checkforupdates;
        private GroupBox newupdate;
        private ProgressBar progressBar1;
        private Button button2;
        private Timer timer1;
        private IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
                components.Dispose();
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            components = new Container();
            var resources = new ComponentResourceManager(typeof(MainForm));
            checkforupdates = new Button();
            newupdate = new GroupBox();
            button2 = new Button();
            progressBar1 = new ProgressBar();
            timer1 = new Timer(components);
            newupdate.SuspendLayout();
            SuspendLayout();
            checkforupdates.Location = new Point(12, 10);
            checkforupdates.Name = "checkforupdates";
            checkforupdates.Size = new Size(265, 27);
            checkforupdates.TabIndex = 0;
            checkforupdates.Text = "Check for Updates";
            checkforupdates.UseVisualStyleBackColor = true;
            checkforupdates.Click += CheckForUpdates_Click;
            newupdate.Controls.Add(progressBar1);
            newupdate.Controls.Add(button2);
            newupdate.Location = new Point(12, 45);
            newupdate.Name = "newupdate";
            newupdate.Size = new Size(265, 80);
            newupdate.TabIndex = 1;
            newupdate.TabStop = false;
            newupdate.Text = "New Update Available";
            newupdate.Enter += newupdate_Enter;
            button2.Location = new Point(6, 19);
            button2.Name = "button2";
            button2.Size = new Size(253, 25);
            button2.TabIndex = 1;
            button2.Text = "Install (Ver. 1.0.1)";
            button2.UseVisualStyleBackColor = true;
            button2.Click += button2_Click;
            progressBar1.Location = new Point(6, 50);
            progressBar1.Name = "progressBar1";
            progressBar1.Size = new Size(253, 23);
            progressBar1.TabIndex = 2;
            timer1.Tick += timer1_Tick;
            AutoScaleDimensions = new SizeF(6f, 13f);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(289, 48);
            Controls.Add(newupdate);
            Controls.Add(checkforupdates);
            Icon = (Icon) resources.GetObject("$this.Icon");
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "MainForm";
            StartPosition = FormStartPosition.CenterScreen;
            Text = "VENOM";
            Load += MainForm_Load;
            newupdate.ResumeLayout(false);
            ResumeLayout(false);
        }
    }
}
