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
        public int v = 1;
        
        public MainForm()
            => InitializeComponent();
        
        private void CheckForUpdates_Click(object sender, EventArgs e)
        {
            timer1.Start();
            var str = ConfigurationManager.AppSettings["UpdatePage"];
            var webRequest2 = WebRequest.Create(str);
            var response = webRequest2.GetResponse();
            var streamReader = new StreamReader(response.GetResponseStream());
            var end = streamReader.ReadToEnd();
            response.Close();
            var num1 = end.IndexOf("<p>") + 3;
            if (num1 < 3)
                return;
            var num2 = end.Substring(num1).IndexOf("</p>");
            if (num2 < 0)
                return;
            var newVersionBuild = end.Substring(num1, num2);
            if (short.TryParse(newVersionBuild, out var build))
                v = build;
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
            if (v == 1)
                return;
            Size = new Size(305, 169);
            newupdate.Visible = true;
        }
    }
}
