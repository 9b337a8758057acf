// Stand-in for this machine: Windows' web host finds a page whatever the letter case of its URL
// (the programs' links write the same page as ProjectRFIDetailView.aspx and
// ProjectRFIDetailview.aspx, ../cal/ and ../Cal/); Linux file names are case-sensitive. This
// module, registered in each web application's web.config and copied into its bin by
// run/start.sh, sends a request whose path names no file to the file whose name differs only in
// letter case.
using System;
using System.IO;
using System.Linq;
using System.Web;

namespace WebHost
{
    public class CaseInsensitivePaths : IHttpModule
    {
        public void Init(HttpApplication app)
        {
            app.BeginRequest += (sender, e) =>
            {
                var context = ((HttpApplication)sender).Context;
                string physical = context.Request.PhysicalPath;
                if (File.Exists(physical) || Directory.Exists(physical)) return;
                string root = context.Request.PhysicalApplicationPath;
                string relative = context.Request.AppRelativeCurrentExecutionFilePath.TrimStart('~', '/');
                string found = root;
                foreach (string part in relative.Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    if (!Directory.Exists(found)) return;
                    string match = Directory.EnumerateFileSystemEntries(found)
                        .FirstOrDefault(p => string.Equals(Path.GetFileName(p), part, StringComparison.OrdinalIgnoreCase));
                    if (match == null) return;
                    found = match;
                }
                string virtualPath = "~/" + found.Substring(root.Length).TrimStart('/');
                context.RewritePath(virtualPath, context.Request.PathInfo, context.Request.QueryString.ToString());
            };
        }

        public void Dispose() { }
    }
}
