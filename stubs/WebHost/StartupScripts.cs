// Stand-in for this machine: Windows' web host writes each script that a page registers with
// addScriptTags (ClientScript or ScriptManager RegisterStartupScript / RegisterClientScriptBlock)
// in a <script> block of its own. Mono writes them one after another in one block with nothing
// between them, so a script that ends without ';' runs into the next (selectTab() and the
// ScriptManager's Sys.Application.initialize(); became "selectTab()Sys.Application.initialize();"),
// and one that fails stops every script after it. Before the page renders (SaveStateComplete, hooked
// by CaseInsensitivePaths) each such script is given its own block, as on Windows.
using System;
using System.Reflection;
using System.Web.UI;

namespace WebHost
{
    internal static class StartupScripts
    {
        const BindingFlags Member = BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public;
        static readonly Type Entry = typeof(ClientScriptManager).GetNestedType("ScriptEntry", BindingFlags.NonPublic);
        static readonly FieldInfo Script = Entry?.GetField("Script", Member), Format = Entry?.GetField("Format", Member), Next = Entry?.GetField("Next", Member);
        static readonly FieldInfo[] Lists = { typeof(ClientScriptManager).GetField("startupScriptBlocks", Member), typeof(ClientScriptManager).GetField("clientScriptBlocks", Member) };

        /// <summary>Writes the page's scripts registered with addScriptTags each in a block of its own.</summary>
        internal static void OwnBlocks(Page page)
        {
            if (Script == null || Format == null || Next == null) return;
            foreach (FieldInfo list in Lists)
            {
                for (object entry = list?.GetValue(page.ClientScript); entry != null; entry = Next.GetValue(entry))
                {
                    if (Format.GetValue(entry).ToString() != "AddScriptTag") continue;
                    Script.SetValue(entry, "\n<script type=\"text/javascript\">\n//<![CDATA[\n" + Script.GetValue(entry) + "\n//]]>\n</script>\n");
                    Format.SetValue(entry, Enum.Parse(Format.FieldType, "None"));
                }
            }
        }
    }
}
