/*
 * Fetches the page named by the UpdatePage app setting and reads a build number between its first
 * <p> and </p> into latestBuild. Clicking the check button starts the timer, and each tick shows
 * the update panel once latestBuild is no longer 1.
 */
using System;
using System.Configuration;
using System.Drawing;
using System.IO;
using System.Net;
using System.Windows.Forms;

namespace Loader
{
    public partial class MainForm : Form
    {
        public int latestBuild = 1;
        
        public MainForm()
            => InitializeComponent();
        
        private void CheckForUpdates_Click(object sender, EventArgs e)
        {
            timer1.Start();
            var response = WebRequest.Create(ConfigurationManager.AppSettings["UpdatePage"]).GetResponse();
            var page = new StreamReader(response.GetResponseStream()).ReadToEnd();
            response.Close();
            // IndexOf returns -1 when "<p>" is absent, making start 2, so start < 3 means no tag
            // was found.
            var start = page.IndexOf("<p>") + 3;
            if (start < 3)
                return;
            var length = page.Substring(start).IndexOf("</p>");
            if (length < 0)
                return;
            var newVersionBuild = page.Substring(start, length);
            // A value that does not parse as a short leaves latestBuild unchanged.
            if (short.TryParse(newVersionBuild, out var build))
                latestBuild = build;
        }

        private void MainForm_Load(object sender, EventArgs e)
            => newupdate.Visible = false;

        private void newupdate_Enter(object sender, EventArgs e)
        {
        }

        private void button2_Click(object sender, EventArgs e)
            => checkforupdates.Enabled = false;

        private void timer1_Tick(object sender, EventArgs e)
        {
            // While latestBuild still holds 1, the form stays at its small size and the panel
            // stays hidden.
            if (latestBuild == 1)
                return;
            Size = new Size(305, 169);
            newupdate.Visible = true;
        }
    }
}
