using System;
using System.IO;
using System.IO.Compression;
using System.Net;
using System.Text;
using System.Threading.Tasks;

namespace SolbeLia.Library
{
    public partial class UsageRecorder
    {
        /// <summary>
        /// Returns true only when the archive was uploaded and the local log files were deleted;
        /// every early exit and a failed upload return false.
        /// </summary>
        public async Task<bool> SendUsageData()
        {
            if (!IsEnabled)
            {
                return false;
            }

            WriteLogEntry("Starting to send usage data to server...");
            string text = LogPath;
            DirectoryInfo directoryInfo = new DirectoryInfo(text);
            if (directoryInfo.GetFiles().Length == 0)
            {
                WriteLogEntry("No log files to send.");
                return false;
            }

            WriteLogEntry("Creating zip archive...");
            string text2 = Path.GetTempPath();
            // The temp path from Path.GetTempPath ends with a separator, so the GUID name is
            // appended directly; a fresh GUID keeps concurrent sends from sharing one archive.
            string text3 = string.Format("{0}{1}.zip", text2, Guid.NewGuid());

            try
            {
                // The archive goes outside the log directory so it is not packed into itself.
                // Files listed before zipping are the ones the archive holds.
                FileInfo[] array = directoryInfo.GetFiles();
                ZipFile.CreateFromDirectory(text, text3);
                if (!File.Exists(text3))
                {
                    return false;
                }

                if (await UploadFile(text3))
                {
                    WriteLogEntry("Deleting log files");
                    // Only the archived files are deleted; files written during the upload stay
                    // for the next send.
                    for (int num = 0; num < array.Length; num++)
                    {
                        FileInfo fileInfo = array[num];
                        fileInfo.Delete();
                    }
                    return true;
                }
            }
            finally
            {
                // Runs on success, failure and exceptions, so the temporary archive never outlives
                // the call.
                if (File.Exists(text3))
                {
                    File.Delete(text3);
                }
            }

            return false;
        }

        private async Task<bool> UploadFile(string filePath)
        {
            WriteLogEntry("Sending data to server...");
            using (WebClient webClient = new WebClient())
            {
                byte[] bytes = await webClient.UploadFileTaskAsync(new Uri(ServerUri, "upload"), filePath);
                if (bytes != null)
                {
                    WriteLogEntry(Encoding.ASCII.GetString(bytes));
                    return true;
                }

                return false;
            }
        }
    }
}
