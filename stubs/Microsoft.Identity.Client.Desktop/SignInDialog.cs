// Part of the Desktop stand-in (see DesktopExtensions.cs): the embedded web view MSAL signs in
// through. It reads the authorize page's form (hidden fields, labelled text and password inputs,
// submit buttons), shows it as a dialog and posts it back as a browser would. A redirect to the
// program's redirect URI ends the sign-in with that address; a page that comes back (for example
// with its error) is shown in its place. Closing the dialog cancels the sign-in.
using System.Drawing;
using System.Net;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;
using Microsoft.Identity.Client.Extensibility;

namespace Microsoft.Identity.Client.Desktop
{
    /// <summary>
    /// SignInWebUi fetches the authorize page with a client that does not follow redirects, then
    /// waits on a task that the dialog completes from its own STA thread. The dialog completes it
    /// with the redirect address, or with null when it is closed, and null becomes MSAL's
    /// cancellation error. No script on the pages runs, unlike in a browser, so the dialog sees
    /// only what the server renders.
    /// </summary>
    class SignInWebUi : ICustomWebUi
    {
        internal static readonly HttpClient Http = new HttpClient(new HttpClientHandler { AllowAutoRedirect = false });

        public async Task<Uri> AcquireAuthorizationCodeAsync(Uri authorizationUri, Uri redirectUri, CancellationToken cancellationToken)
        {
            var page = await Http.GetStringAsync(authorizationUri).ConfigureAwait(false);
            var done = new TaskCompletionSource<Uri>();
            // The dialog runs on a thread of its own, as MSAL's own web view does.
            var ui = new Thread(() =>
            {
                try
                {
                    using (var dialog = new SignInDialog(authorizationUri, redirectUri, page))
                        done.TrySetResult(dialog.ShowDialog() == DialogResult.OK ? dialog.Result : null);
                }
                catch (Exception e)
                {
                    done.TrySetException(e);
                }
            });
            ui.SetApartmentState(ApartmentState.STA);
            ui.Start();
            return await done.Task.ConfigureAwait(false)
                   ?? throw new MsalClientException(MsalError.AuthenticationCanceledError, "User canceled authentication.");
        }
    }

    class SignInDialog : Form
    {
        readonly Uri page, redirect;
        readonly Dictionary<string, string> hidden = new Dictionary<string, string>();
        readonly List<TextBox> boxes = new List<TextBox>();
        readonly FlowLayoutPanel panel = new FlowLayoutPanel { FlowDirection = FlowDirection.TopDown, WrapContents = false, AutoSize = true, Padding = new Padding(12) };
        public Uri Result { get; private set; }

        public SignInDialog(Uri page, Uri redirect, string html)
        {
            this.page = page;
            this.redirect = redirect;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterScreen;
            MinimizeBox = MaximizeBox = false;
            AutoSize = true;
            AutoSizeMode = AutoSizeMode.GrowAndShrink;
            Controls.Add(panel);
            ShowPage(html);
        }

        static string Find(string html, string pattern)
        {
            var m = Regex.Match(html, pattern, RegexOptions.Singleline | RegexOptions.IgnoreCase);
            return m.Success ? WebUtility.HtmlDecode(m.Groups[1].Value) : null;
        }

        static Dictionary<string, string> Attributes(string tag)
        {
            var a = new Dictionary<string, string>();
            foreach (Match m in Regex.Matches(tag, "([\\w-]+)=\"([^\"]*)\"")) a[m.Groups[1].Value] = WebUtility.HtmlDecode(m.Groups[2].Value);
            return a;
        }

        void ShowPage(string html)
        {
            panel.Controls.Clear();
            hidden.Clear();
            boxes.Clear();
            AcceptButton = null;
            Text = Find(html, "<title>(.*?)</title>") ?? "Sign in";
            var error = Find(html, "<p id=\"error\"[^>]*>(.*?)</p>");
            if (error != null) panel.Controls.Add(new Label { Text = error, ForeColor = Color.Red, AutoSize = true });
            // Only input elements are read, so select and textarea fields are neither shown nor
            // posted, as a browser would show and post them.
            foreach (Match m in Regex.Matches(html, "<input ([^>]*?)/?>"))
            {
                var a = Attributes(m.Groups[1].Value);
                if (!a.TryGetValue("name", out var name)) continue;
                a.TryGetValue("type", out var type);
                a.TryGetValue("value", out var value);
                if (type == "hidden")
                {
                    hidden[name] = value ?? "";
                    continue;
                }
                panel.Controls.Add(new Label { Text = Find(html, $"<label for=\"{(a.TryGetValue("id", out var id) ? id : name)}\">(.*?)</label>") ?? name, AutoSize = true });
                var box = new TextBox { Name = name, Text = value ?? "", Width = 280, UseSystemPasswordChar = type == "password" };
                panel.Controls.Add(box);
                boxes.Add(box);
            }
            if (boxes.Count == 0 && hidden.Count == 0)
                panel.Controls.Add(new Label { Text = Regex.Replace(html, "<[^>]+>", " ").Trim(), AutoSize = true, MaximumSize = new Size(400, 0) });
            var buttons = new FlowLayoutPanel { AutoSize = true, WrapContents = false };
            foreach (Match m in Regex.Matches(html, "<button ([^>]*)>(.*?)</button>", RegexOptions.Singleline))
            {
                var a = Attributes(m.Groups[1].Value);
                var button = new Button { Text = WebUtility.HtmlDecode(m.Groups[2].Value), AutoSize = true };
                button.Click += (s, e) => Post(a.TryGetValue("name", out var n) ? n : null, a.TryGetValue("value", out var v) ? v : "");
                buttons.Controls.Add(button);
                if (AcceptButton == null) AcceptButton = button;
            }
            panel.Controls.Add(buttons);
            if (boxes.Count > 0) ActiveControl = boxes[0];
        }

        /// <summary>Posts the form back to the page's address with the pressed button's name and value.</summary>
        void Post(string name, string value)
        {
            var form = new Dictionary<string, string>(hidden);
            foreach (var box in boxes) form[box.Name] = box.Text;
            if (name != null) form[name] = value;
            UseWaitCursor = true;
            try
            {
                var response = Task.Run(() => SignInWebUi.Http.PostAsync(page, new FormUrlEncodedContent(form))).Result;
                var to = response.Headers.Location;
                if (to != null && to.IsAbsoluteUri && to.Scheme == redirect.Scheme && to.Authority == redirect.Authority)
                {
                    Result = to;
                    DialogResult = DialogResult.OK;
                    return;
                }
                ShowPage(Task.Run(() => response.Content.ReadAsStringAsync()).Result);
            }
            catch (Exception e)
            {
                ShowPage($"<p id=\"error\">{WebUtility.HtmlEncode(e.GetBaseException().Message)}</p>");
            }
            finally
            {
                UseWaitCursor = false;
            }
        }
    }
}
