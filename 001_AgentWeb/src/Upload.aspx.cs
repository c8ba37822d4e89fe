/*
 * Serves a page that either renders a multipart upload form or, when the request carries the
 * cmdUpload field, saves the posted file. Page_Load wraps all output in TryCatch. ReceiveFiles
 * lists every posted file field, then stores the first non-empty one named printfile in an upload
 * folder under the system temp directory.
 */
using System;
using System.Web;
using PSVCore;
using System.IO;

namespace AgentWeb {
    public class Upload : PageBase {
        protected void Page_Load(object sender, EventArgs e) {
            TryCatch(delegate {
                wPageTitle("Upload Print File");

                // The submit button's name is posted with the form, so its presence in the request
                // marks a submission rather than a first visit.
                if (HasQuery("cmdUpload")) {
                    WriteFlush("<p>Saving files...");
                    ReceiveFiles();
                    Write("<p>Done.</p>");
                }
                else {
                    Write("<form action=upload.aspx method=post enctype=multipart/form-data>");
                    Write("File: <input type='file' name='printfile'>");
                    Write("<input type='submit' name='cmdUpload' value='Send' >");
                    Write("</form>");
                }
            });            
        }

        bool ReceiveFiles() {
            Write("<p>Request.Files.Count: " + Request.Files.Count);

            // Iterates the posted field names, not the client file names; fields other than
            // printfile are only listed.
            foreach (string file in Request.Files) {
                Write("<li>filename: " + HttpUtility.HtmlEncode(file));
                if (file != "printfile") continue;
                var hpf = Request.Files[file];
                // Empty uploads are skipped, so a form sent with no file chosen saves nothing.
                if (hpf.ContentLength == 0) continue;
                var filename = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Path.GetFileName(hpf.FileName));
                Write("<p>Received file: " + HttpUtility.HtmlEncode(hpf.FileName) + " size: " + hpf.ContentLength);

                // Path.GetFileName drops any directory part the client sent, so C:\docs\a.prn is
                // stored as upload\a.prn under the temp path.
                string dstFn = Path.Combine(Path.GetTempPath(), "upload", Path.GetFileName(hpf.FileName));
                // CreateDirectory has no effect when the folder already exists, so it can run on
                // every upload.
                Directory.CreateDirectory(Path.GetDirectoryName(dstFn));
                hpf.SaveAs(dstFn);
                Write("<p>saved to: " + HttpUtility.HtmlEncode(dstFn));
                // Returns after the first saved file, so at most one file is stored per request.
                return true;
            }
            return false;
        }
    }    
}
