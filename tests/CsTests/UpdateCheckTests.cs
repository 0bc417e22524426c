/*
 * Drives the update-check window from outside: one test runs the built program under mono, and the
 * others serve a one-number page from a local HttpListener, click MainForm's buttons and inspect
 * its controls by name.
 */
using System;
using System.Configuration;
using System.Diagnostics;
using System.Net;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;
using Loader;
using Xunit;

public class UpdateCheckTests
{
    [Fact]
    public void ProgramStartsTheWindow()
    {
        using (var p = Process.Start("mono", "\"" + typeof(MainForm).Assembly.Location + "\""))
        {
            // False means the process was still running after three seconds; Kill ends it before
            // the process handle is disposed.
            Assert.False(p.WaitForExit(3000));
            p.Kill();
        }
    }

    [Fact]
    public void CheckShowsNewUpdateOnlyForAnotherBuild()
    {
        using (var form = Checked("2"))
        {
            Assert.True(form.Controls["newupdate"].Visible);
            Assert.Equal(169, form.Height);
        }
        using (var form = Checked("1"))
            Assert.False(form.Controls["newupdate"].Visible);
    }

    [Fact]
    public void InstallDisablesCheck()
    {
        using (var form = Checked("2"))
        {
            ((Button)form.Controls.Find("button2", true)[0]).PerformClick();
            Assert.False(form.Controls["checkforupdates"].Enabled);
        }
    }

    // Serves a page with the given build number where the config points, shows the window,
    // clicks "Check for Updates" and lets the timer tick.
    static Form Checked(string build)
    {
        using (var listener = new HttpListener())
        {
            listener.Prefixes.Add(ConfigurationManager.AppSettings["UpdatePage"]);
            listener.Start();
            // GetContext blocks until a request arrives, so one request is answered on a worker
            // thread while this thread runs the form.
            Task.Run(() =>
            {
                var c = listener.GetContext();
                var page = Encoding.ASCII.GetBytes("<html><body><p>" + build + "</p></body></html>");
                c.Response.OutputStream.Write(page, 0, page.Length);
                c.Response.Close();
            });
            var form = new MainForm();
            form.Show();
            ((Button)form.Controls["checkforupdates"]).PerformClick();
            // DoEvents lets the form's timer and handlers run on this thread; the loop ends when
            // newupdate shows or after two seconds, so a case that never shows it waits the full
            // two seconds.
            for (var end = DateTime.Now.AddSeconds(2); DateTime.Now < end && !form.Controls["newupdate"].Visible;)
            {
                Application.DoEvents();
                Thread.Sleep(20);
            }
            return form;
        }
    }
}
