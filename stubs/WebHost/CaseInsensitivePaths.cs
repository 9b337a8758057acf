// Stand-in for this machine: Windows' web host finds a page whatever the letter case of its URL
// (the programs' links write the same page as ProjectRFIDetailView.aspx and
// ProjectRFIDetailview.aspx, ../cal/ and ../Cal/); Linux file names are case-sensitive. This
// module, registered in each web application's web.config and copied into its bin by
// run/start.sh, sends a request whose path names no file to the file whose name differs only in
// letter case, and reads a query string as Windows does. Server.Transfer and Server.Execute
// (../cal/EventList.aspx for Cal/) pass no module: they ask the page handler factory for the page, and Mono's page compiler reads the page's file by
// its own name; so the pages' handler factory (registered in web.config beside the module) asks
// for the page whose name differs only in letter case.
// Response.End (and Server.Transfer and Response.Redirect, which call it) stops a page with a
// ThreadAbortException; a Catch may take it, and at the Catch's end it is thrown again. Mono throws it
// again there only when a check of the stack position against the one it noted when the Catch took it
// passes, which here often fails: the abort stays requested (ThreadState.AbortRequested) while the page
// goes on and renders after the file or page it sent. The module ends such a page at its next step.
using System;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Threading;
using System.Web;
using System.Web.UI;

namespace WebHost
{
    public class CaseInsensitivePaths : IHttpModule
    {
        public void Init(HttpApplication app)
        {
            app.BeginRequest += (sender, e) =>
            {
                var context = ((HttpApplication)sender).Context;
                string raw = context.Request.RawUrl, query = raw.Contains("?") ? raw.Substring(raw.IndexOf('?') + 1) : "";
                // Mono reads "&nbsp;" in a query string as the character it names; Windows reads the "&" as
                // the start of the next item (a list's empty cell handed on as Project_ID=&nbsp; is empty)
                string windowsQuery = Regex.Replace(query, "&(#?[A-Za-z0-9]+);", "&$1%3B");
                string physical = context.Request.PhysicalPath;
                string virtualPath = File.Exists(physical) || Directory.Exists(physical) ? null : Find(context.Request.AppRelativeCurrentExecutionFilePath);
                if (virtualPath == null && windowsQuery == query) return;
                context.RewritePath(virtualPath ?? context.Request.FilePath, context.Request.PathInfo, windowsQuery);
            };
            app.PreRequestHandlerExecute += (sender, e) =>
            {
                var context = ((HttpApplication)sender).Context;
                var page = context.Handler as Page;
                if (page == null) return;
                // an abort still pending after the page's own code: end the page as Windows would have
                EventHandler endIfAborted = (s, a) =>
                {
                    if ((Thread.CurrentThread.ThreadState & ThreadState.AbortRequested) == 0) return;
                    Thread.ResetAbort();
                    context.Response.End();
                };
                page.LoadComplete += endIfAborted;
                page.SaveStateComplete += endIfAborted;
                // each registered script in a block of its own, as on Windows (StartupScripts.cs)
                page.SaveStateComplete += (s, a) => StartupScripts.OwnBlocks(page);
            };
        }

        /// <summary>The app-relative path (~/...) of the file whose path differs from the given one only in letter case, or null.</summary>
        internal static string Find(string virtualPath)
        {
            string root = HttpRuntime.AppDomainAppPath;
            string relative = VirtualPathUtility.ToAppRelative(virtualPath).TrimStart('~', '/');
            string found = root;
            foreach (string part in relative.Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries))
            {
                if (!Directory.Exists(found)) return null;
                string match = Directory.EnumerateFileSystemEntries(found)
                    .FirstOrDefault(p => string.Equals(Path.GetFileName(p), part, StringComparison.OrdinalIgnoreCase));
                if (match == null) return null;
                found = match;
            }
            return "~/" + found.Substring(root.Length).TrimStart('/');
        }

        public void Dispose() { }
    }

    /// <summary>The pages' handler factory: a page asked for by a name that differs only in letter case is the page on disk.</summary>
    public class CaseInsensitivePages : IHttpHandlerFactory
    {
        public IHttpHandler GetHandler(HttpContext context, string requestType, string url, string pathTranslated)
        {
            string found = File.Exists(pathTranslated) ? null : CaseInsensitivePaths.Find(url);
            if (found != null) pathTranslated = context.Server.MapPath(found);
            IHttpHandler handler = PageParser.GetCompiledPageInstance(found ?? url, pathTranslated, context);
            // a page that Server.Transfer runs gets its scripts in blocks of their own too
            if (handler is Page page) page.SaveStateComplete += (s, a) => StartupScripts.OwnBlocks(page);
            return handler;
        }

        public void ReleaseHandler(IHttpHandler handler) { }
    }
}
