using Microsoft.VisualBasic;
using System;
using System.Diagnostics;
using System.IO;
using System.IO.Compression;
using System.Net;
using System.Text;
using System.Threading.Tasks;

namespace SolbeLia.Library.Application
{
	public partial class UsageRecorder
	{
		/// <summary>
		/// Returns true only when the archive uploaded and the local logs were deleted; false when
		/// the folder has no files or the upload returned no response.
		/// </summary>
		public async Task<bool> SendLogsToServer()
		{
			Trace.WriteLine("Starting to send usage data to server...");
			System.IO.DirectoryInfo _logPathInfo = new System.IO.DirectoryInfo(this._logPath);
			if (_logPathInfo.GetFiles().Length == 0)
			{
				Trace.WriteLine("No log files to send.");
				return false;
			}

			Trace.WriteLine("Creating zip archive...");
			var tempFolder = Path.GetTempPath();
			// GetTempPath ends with a separator, so plain concatenation gives a full path; the
			// GUID keeps concurrent runs from colliding.
			var archiveFileName = String.Format("{0}{1}.zip", tempFolder, Guid.NewGuid());

			try
			{
				// Files listed before zipping are the ones the archive holds.
				FileInfo[] sentFiles = _logPathInfo.GetFiles();
				ZipFile.CreateFromDirectory(this._logPath, archiveFileName);
				if (File.Exists(archiveFileName))
				{
					if (await UploadFile(archiveFileName))
					{
						Trace.WriteLine("Deleting log files");
						// Only the archived files are deleted; files written meanwhile stay for
						// the next send.
						foreach (FileInfo file in sentFiles)
						{
							file.Delete();
						}
						return true;
					}
				}
			}
			finally
			{
				// Runs on success, failure and exceptions alike, so no archive is left in the temp
				// folder.
				if (File.Exists(archiveFileName))
					File.Delete(archiveFileName);
			}
			return false;
		}

		public async Task<bool> UploadFile(string fileToUpload)
		{
			System.Diagnostics.Trace.WriteLine("Sending data to server...");
			using (WebClient webClient = new System.Net.WebClient())
			{
				var responseArray = await webClient.UploadFileTaskAsync(new Uri(this._serverUri, "upload"), fileToUpload);
				if (responseArray != null)
				{
					Trace.WriteLine(System.Text.Encoding.ASCII.GetString(responseArray));
					return true;
				}
			}
			return false;
		}
	}
}
