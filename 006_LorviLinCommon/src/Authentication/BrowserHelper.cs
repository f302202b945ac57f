using System;
using System.Drawing;
using System.Threading.Tasks;
using System.Windows.Forms;
using Microsoft.Web.WebView2.Core;
using Microsoft.Web.WebView2.WinForms;
using LorviLin.Common.Config;
using LorviLin.Common.Logging;

namespace LorviLin.Common.Authentication
{
    /// <summary>
    /// Helper to login from a browser window. Allows to navigate between Url(s) until a final target URL is reached.
    /// </summary>
    internal sealed class BrowserHelper: IDisposable
    {
        private bool _disposed;
        private readonly Form _form;
        private readonly WebView2 _browser;
        private readonly TaskCompletionSource<Uri> _taskCompletionSource;
        /// <summary>
        /// Holds only the scheme, host and path of the target, so a redirect that carries tokens in
        /// its query or fragment still matches.
        /// </summary>
        private string _targetUrl;

        public BrowserHelper(string windowTitle, Size minBrowserSize)
        {
            _disposed = false;
            _taskCompletionSource = new TaskCompletionSource<Uri>();

            // Settings for WebView2 control with its own user data folder
            _browser = new WebView2
            {
                Dock = DockStyle.Fill,
            };
            // Must be set before the control creates its core; the login window keeps its cookies
            // and session under FileSystem.EdgeDataPath.
            _browser.CreationProperties = new CoreWebView2CreationProperties
            {
                UserDataFolder = FileSystem.EdgeDataPath,
            };

            // Add the navigation event handler
            _browser.NavigationStarting += BrowserOnNavigated;

            //Create a window form
            _form = new Form
            {
                Text = windowTitle,
                MinimumSize = minBrowserSize,
                Width = 0,
                Height = 0,
                AllowTransparency = true,
                Icon = CommonResources.GetLorviLinOfficeIcon()
            };

            //add the browser to the window form
            _form.Controls.Add(_browser);
            // Closing the window before the target is reached completes the wait with null, which
            // callers treat as a cancellation.
            _form.Closed += FormClosedByUser;
        }

        public void Dispose()
        {
            if (!_disposed)
            {
                _form.Dispose();
                _browser.Dispose();
                _disposed = true;
            }
        }


        /// <summary>
        /// Show the login browser from startUrl and navigate until reaching targetUrl (ignoring the url hash).
        /// WARNING user must close the web browser otherwise the function won't return if the targetUrl is not reached!
        /// </summary>
        public async Task<Uri> NavigateAndWaitForRedirectAsync(Uri startUrl, Uri targetUrl)
        {
            _targetUrl = targetUrl.GetLeftPart(UriPartial.Path);

            // Navigate and show window
            _browser.Source = startUrl;
            _form.Show();

            // This will only return once either targetUrl is reached or the window is closed
            return await _taskCompletionSource.Task;
        }


        /// <summary>
        /// If we are at the target URL the login sequence was successful: close the window and set the result.
        /// Do nothing otherwise.
        /// </summary>
        private void BrowserOnNavigated(object sender, CoreWebView2NavigationStartingEventArgs args)
        {
            Log.Info($"[OAuth] Navigating to {args.Uri}");
            var uri = new Uri(args.Uri);
            var comparison = StringComparison.OrdinalIgnoreCase;
            // Runs on NavigationStarting, so the match happens before the redirect page loads; the
            // case of the path is ignored.
            if (!string.Equals(uri.GetLeftPart(UriPartial.Path), _targetUrl, comparison))
            {
                // The current page isn't the one we're waiting for
                return;
            }

            // Unhooked first so that closing the window here is not also reported as a user
            // cancellation.
            _form.Closed -= FormClosedByUser;
            if (_form.Visible)
            {
                _form.Close();
            }

            _taskCompletionSource.SetResult(uri);
        }

        /// <summary>
        /// If the user closes the browser: let him be and move on
        /// </summary>
        private void FormClosedByUser(object sender, EventArgs e)
        {
            _taskCompletionSource.SetResult(null);
        }
    }
}
