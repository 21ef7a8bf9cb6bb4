/*
 * Wraps a remote storage web API for one project. The constructor derives a container name from
 * the project name. Each transfer method then builds a query URL from DataRootURL plus a
 * controller action, makes sure an HttpClient exists through BuildPostClient, and issues a GET for
 * downloads or a POST of a file or an in-memory zip for uploads. Downloads land in
 * LocalReportsFolder, either streamed as a single file or extracted from a returned zip through
 * ExtractZipStreamAndSaveAsync. The upload, download and mapping methods catch every exception and
 * return false or null instead, appending a message to MyErrors, which keeps growing across calls
 * on the same instance.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Text.Json;
using System.Threading.Tasks;
using ctxCore.Models;

namespace dalneRio
{
    public class ProjectCloudStorageAPI
    {
        /// <summary>
        /// Read once when the type is first used, from the ctxCloudStorageUrl app setting with a
        /// built-in fallback. It is static, so a change affects every instance. BuildDataMethodURL
        /// appends the action directly, so the value needs its trailing slash.
        /// </summary>
        public static string DataRootURL { get; set; } = System.Configuration.ConfigurationManager.AppSettings["ctxCloudStorageUrl"] ?? "https://data.cloudhost.example/api/";
        /// <summary>
        /// Set only by the constructor, from the lower-cased project name with spaces turned into
        /// hyphens, and sent as the ProjectContainer query value on every request.
        /// </summary>
        public string ProjectContainerName { get; set; }

        public string ProjectName { get; set; }

        public string LocalReportsFolder { get; set; }

        public bool CreateContainerIfRequired { get; set; }

        /// <summary>
        /// Applied as a Bearer header only when BuildPostClient creates its own client. It must
        /// therefore be set before the first request, and it has no effect when a client was passed
        /// to the constructor.
        /// </summary>
        public string AccessToken { get; set; } = "";

        public HttpClient Client { get; set; }

        /// <summary>
        /// Only DownloadSpecificFile writes this: it clears it on entry and sets it when the server
        /// answers 404.
        /// </summary>
        public string InfoMessage { get; set; } = "";

        /// <summary>
        /// Example: "Site Reports" gives container "site-reports", while ProjectName keeps the
        /// original text. A null client leaves Client unset so that BuildPostClient creates one on
        /// first use; a null projectName throws here.
        /// </summary>
        public ProjectCloudStorageAPI(string projectName,
                                           HttpClient UseThisClient,
                                           string localPath
                                          )
        {
            this.ProjectContainerName = projectName.ToLower().Replace(" ", "-");
            this.ProjectName = projectName;
            this.LocalReportsFolder = localPath;
            if (UseThisClient != null)
            {
                this.Client = UseThisClient;
            }
        }

        /// <summary>
        /// Plain concatenation with no encoding, so the query values built by callers, such as file
        /// and folder names, go into the URL exactly as given.
        /// </summary>
        private string BuildDataMethodURL(string ControllerAction)
        {
            return DataRootURL + ControllerAction;
        }

        /// <summary>
        /// Lazily creates the client on the first request; once Client is set, later calls change
        /// nothing, including its headers.
        /// </summary>
        private void BuildPostClient()
        {
            if (this.Client == null)
            {
                this.Client = new HttpClient();

                if (!String.IsNullOrEmpty(AccessToken))
                {
                    this.Client.DefaultRequestHeaders.Authorization
                         = new AuthenticationHeaderValue("Bearer", this.AccessToken);
                }
            }
        }

        /// <summary>
        /// Asks the server for the container's folder map with ActionType=Map and deserializes the
        /// JSON body with case-insensitive property names. Returns null when the body is empty,
        /// when the status is not a success (after recording the reason phrase) or when anything
        /// throws (after recording the exception message).
        /// </summary>
        public async Task<List<galretiaFolderItem>> GetCloudFolderMappings()
        {
            try
            {
                this.BuildPostClient();
                if (this.Client == null) { return null; }
                List<galretiaFolderItem> lst = null;
                String data = "";
                string url = this.BuildDataMethodURL("dalneRioDownload?ProjectContainer=" + this.ProjectContainerName + "&ActionType=Map&Value=All");
                if (this.Client != null)
                {
                    HttpResponseMessage resp = await this.Client.GetAsync(url);
                    if (resp.IsSuccessStatusCode)
                    {
                        data = await resp.Content.ReadAsStringAsync();
                        if (!String.IsNullOrEmpty(data))
                        {
                            var opts = new JsonSerializerOptions()
                            {
                                PropertyNameCaseInsensitive = true
                            };
                            lst = JsonSerializer.Deserialize<List<galretiaFolderItem>>(data, opts);
                        }
                    }
                    else
                    {
                        this.AddError(resp.ReasonPhrase);
                    }
                }
                return lst;
            }
            catch (Exception ex)
            {
                this.AddError(ex.Message + " in DownloadSpecificFileFromStorage");
                return null;
            }
        }


        /// <summary>
        /// Streams one named file from the container into LocalReportsFolder, creating that folder
        /// if needed and overwriting any existing file of the same name. A 404 sets InfoMessage and
        /// returns false without adding to MyErrors; any other failed status records the reason
        /// phrase.
        /// </summary>
        public async Task<bool> DownloadSpecificFile(string fname)
        {
            try
            {
                this.InfoMessage = "";
                bool ans = false;
                if (!Directory.Exists(this.LocalReportsFolder))
                {
                    Directory.CreateDirectory(this.LocalReportsFolder);
                }
                // fname is joined with a backslash, so a name such as "sub\a.txt" needs the
                // subfolder to exist already; otherwise FileStream throws and the catch returns
                // false.
                string pth = this.LocalReportsFolder + "\\" + fname;

                this.BuildPostClient();
                if (this.Client == null) { return false; }
                string url = this.BuildDataMethodURL("dalneRioDownload?ProjectContainer=" + this.ProjectContainerName + "&ActionType=GetFile&Value=" + fname);
                if (this.Client != null)
                {
                    HttpResponseMessage response = await this.Client.GetAsync(url);
                    if (response.IsSuccessStatusCode)
                    {
                        // FileShare.None keeps other readers and writers off the file during the
                        // copy, and ans turns true only after the whole stream has been copied.
                        using (var fileStream = new FileStream(pth,
                            FileMode.Create,
                            FileAccess.Write, FileShare.None))
                        {
                            using (var contentStream = await response.Content.ReadAsStreamAsync())
                            {
                                await contentStream.CopyToAsync(fileStream);
                                ans = true;
                            }
                        }
                    }
                    else
                    {
                        if (response.StatusCode == HttpStatusCode.NotFound)
                        {
                            this.InfoMessage = "File not found";
                            return false;
                        }
                        else
                        {
                            this.AddError(response.ReasonPhrase);
                        }
                    }
                }
                return ans;
            }
            catch (Exception ex)
            {
                this.AddError(ex.Message + " in DownloadSpecificFileFromStorage");
                return false;
            }
        }

        /// <summary>
        /// Posts one local file as a raw octet stream. It returns true only for a success status
        /// whose body is exactly "Success"; any other body returns false without an error entry,
        /// and a missing local file returns false at once.
        /// </summary>
        public async Task<bool> UploadSingleFile(string fname)
        {
            try
            {
                bool ans = false;
                if (!File.Exists(fname))
                {
                    return false;
                }
                // Strips the folder prefix to get the name sent to the server. With
                // LocalReportsFolder "C:\r", "C:\r\sub\a.txt" becomes "sub\a.txt", while a file
                // outside that folder keeps its full path as the name.
                string nf = fname.Replace(this.LocalReportsFolder + "\\", "");
                this.BuildPostClient();
                if (this.Client == null) { return false; }
                string url = this.BuildDataMethodURL("dalneRioUpload?ProjectContainer=" + this.ProjectContainerName + "&ActionType=OneFile&Value=" + nf);
                if (this.Client != null)
                {
                    var contentStream = new StreamContent(new FileStream(fname, FileMode.Open, FileAccess.Read));
                    contentStream.Headers.Add("Content-Type", "application/octet-stream");
                    // TryAddWithoutValidation passes the disposition through as written, with nf
                    // unquoted.
                    contentStream.Headers.TryAddWithoutValidation("content-disposition", "attachment;filename=" + nf);
                    var response = await this.Client.PostAsync(url, contentStream);
                    if (response.IsSuccessStatusCode)
                    {
                        var data = await response.Content.ReadAsStringAsync();
                        if (data == "Success")
                        {
                            ans = true;
                        }
                        else
                        {
                            ans = false;
                        }
                    }
                    else
                    {
                        ans = false;
                        this.AddError(response.ReasonPhrase);
                    }
                }
                return ans;
            }
            catch (Exception ex)
            {
                this.AddError(ex.Message + " in DownloadSpecificFileFromStorage");
                return false;
            }
        }

        /// <summary>
        /// Builds the whole zip in memory and returns it ready to post, or returns null when the
        /// directory is missing.
        /// </summary>
        public StreamContent CreateZipStreamContentFromDirectory(string sourceDirectoryName)
        {
            if (!Directory.Exists(sourceDirectoryName))
            {
                return null;
            }
            var memoryStream = new MemoryStream();
            // leaveOpen is true so that disposing the archive, which writes the zip's central
            // directory, does not close memoryStream. The archive must be disposed before
            // rewinding, or the returned content would be an incomplete zip.
            using (var archive = new System.IO.Compression.ZipArchive(memoryStream, System.IO.Compression.ZipArchiveMode.Create, true))
            {
                this.AddDirectoryToZipArchive(sourceDirectoryName, archive, string.Empty);
            }
            // Rewinds so StreamContent reads the zip from its first byte.
            memoryStream.Position = 0;
            return new StreamContent(memoryStream);
        }

        /// <summary>
        /// Adds the files at this level, then recurses into each subdirectory with its name
        /// appended to the entry prefix, so entry names are relative to the starting folder. For
        /// example, root file "a.txt" stays "a.txt" and file "b.txt" in "sub" gets the prefix
        /// "sub". Empty subdirectories add no entries.
        /// </summary>
        private void AddDirectoryToZipArchive(string sourceDirectoryName, System.IO.Compression.ZipArchive archive, string baseDirectoryName)
        {
            foreach (var directory in Directory.GetFiles(sourceDirectoryName))
            {
                string entryName = Path.Combine(baseDirectoryName, Path.GetFileName(directory));
                archive.CreateEntryFromFile(directory, entryName);
            }

            foreach (var subDirectory in Directory.GetDirectories(sourceDirectoryName))
            {
                string entryName = Path.Combine(baseDirectoryName, Path.GetFileName(subDirectory));
                this.AddDirectoryToZipArchive(subDirectory, archive, entryName);
            }
        }

        /// <summary>
        /// Zips a local folder and posts it with ActionType=OneFolder, passing the folder's own
        /// last path segment as Value; the attachment filename is always fldr.zip. The "Success"
        /// body rule matches UploadSingleFile, and a missing folder returns false before any
        /// request.
        /// </summary>
        public async Task<bool> UploadFolder(string fldr)
        {
            try
            {
                bool ans = false;
                if (!Directory.Exists(fldr))
                {
                    return false;
                }
                string hold = new DirectoryInfo(fldr).Name;
                string nf = "fldr.zip";
                this.BuildPostClient();
                if (this.Client == null) { return false; }
                string url = this.BuildDataMethodURL("dalneRioUpload?ProjectContainer=" + this.ProjectContainerName + "&ActionType=OneFolder&Value=" + hold);
                if (this.Client != null)
                {
                    var contentStream = this.CreateZipStreamContentFromDirectory(fldr);
                    contentStream.Headers.Add("Content-Type", "application/octet-stream");
                    contentStream.Headers.Add("content-disposition", "attachment;filename=" + nf);
                    var response = await this.Client.PostAsync(url, contentStream);
                    if (response.IsSuccessStatusCode)
                    {
                        var data = await response.Content.ReadAsStringAsync();
                        if (data == "Success")
                        {
                            ans = true;
                        }
                        else
                        {
                            ans = false;
                        }
                    }
                    else
                    {
                        ans = false;
                        this.AddError(response.ReasonPhrase);
                    }
                }
                return ans;
            }
            catch (Exception ex)
            {
                this.AddError(ex.Message + " in DownloadSpecificFileFromStorage");
                return false;
            }
        }

        /// <summary>
        /// Runs the same zip-and-post sequence as UploadFolder; only ActionType=All differs in the
        /// request.
        /// </summary>
        public async Task<bool> UploadReportTemplates(string fldr)
        {
            try
            {
                bool ans = false;
                if (!Directory.Exists(fldr))
                {
                    return false;
                }
                string hold = new DirectoryInfo(fldr).Name;
                string nf = "fldr.zip";
                this.BuildPostClient();
                if (this.Client == null) { return false; }
                string url = this.BuildDataMethodURL("dalneRioUpload?ProjectContainer=" + this.ProjectContainerName + "&ActionType=All&Value=" + hold);
                if (this.Client != null)
                {
                    var contentStream = this.CreateZipStreamContentFromDirectory(fldr);
                    contentStream.Headers.Add("Content-Type", "application/octet-stream");
                    contentStream.Headers.Add("content-disposition", "attachment;filename=" + nf);
                    var response = await this.Client.PostAsync(url, contentStream);
                    if (response.IsSuccessStatusCode)
                    {
                        var data = await response.Content.ReadAsStringAsync();
                        if (data == "Success")
                        {
                            ans = true;
                        }
                        else
                        {
                            ans = false;
                        }
                    }
                    else
                    {
                        ans = false;
                        this.AddError(response.ReasonPhrase);
                    }
                }
                return ans;
            }
            catch (Exception ex)
            {
                this.AddError(ex.Message + " in DownloadSpecificFileFromStorage");
                return false;
            }
        }

        /// <summary>
        /// Extracts every entry below destinationPath, creating folders as needed and overwriting
        /// existing files; an empty or null path means the current directory. The base path gets a
        /// trailing separator so that the prefix test cannot match a sibling such as "C:\r2" for
        /// "C:\r". Example with base "C:\r\": entry "a/b.txt" resolves to "C:\r\a\b.txt" and is
        /// written, while "../x.txt" resolves to "C:\x.txt" and throws InvalidDataException.
        /// Entries written before the throw stay on disk, and this method does not catch it.
        /// </summary>
        public async Task ExtractZipStreamAndSaveAsync(Stream zipStream, string destinationPath)
        {
            string basePath = Path.GetFullPath(String.IsNullOrEmpty(destinationPath) ? "." : destinationPath);
            if (!basePath.EndsWith(Path.DirectorySeparatorChar.ToString(), StringComparison.Ordinal))
            {
                basePath += Path.DirectorySeparatorChar;
            }
            using (var archive = new System.IO.Compression.ZipArchive(zipStream))
            {
                foreach (var entry in archive.Entries)
                {
                    var entryPath = Path.GetFullPath(Path.Combine(basePath, entry.FullName));
                    if (!entryPath.StartsWith(basePath, StringComparison.Ordinal))
                    {
                        throw new InvalidDataException("Zip entry '" + entry.FullName + "' is outside the destination folder.");
                    }
                    Directory.CreateDirectory(Path.GetDirectoryName(entryPath));
                    using (var entryStream = entry.Open())
                    using (var fileStream = new FileStream(entryPath, FileMode.Create))
                    {
                        await entryStream.CopyToAsync(fileStream);
                    }

                }
            }
        }

        /// <summary>
        /// Downloads the whole container as a zip (ActionType=zip) and extracts it straight from
        /// the response stream into LocalReportsFolder, so no zip file is saved locally. If
        /// extraction throws, the catch records the message and returns false, though files already
        /// extracted remain.
        /// </summary>
        public async Task<bool> DownloadAllFiles()
        {
            try
            {
                bool ans = false;
                string nf = "all.zip";
                if (!Directory.Exists(this.LocalReportsFolder))
                {
                    Directory.CreateDirectory(this.LocalReportsFolder);
                }

                string hold = this.LocalReportsFolder + "\\" + nf;

                this.BuildPostClient();
                if (this.Client == null) { return false; }
                string url = this.BuildDataMethodURL("dalneRioDownload?ProjectContainer=" + this.ProjectContainerName + "&ActionType=zip&Value=" + nf);
                if (this.Client != null)
                {
                    HttpResponseMessage response = await this.Client.GetAsync(url);
                    if (response.IsSuccessStatusCode)
                    {
                        using (var contentStream = await response.Content.ReadAsStreamAsync())
                        {
                            await this.ExtractZipStreamAndSaveAsync(contentStream, this.LocalReportsFolder);
                            ans = true;
                        }
                    }
                    else
                    {
                        this.AddError(response.ReasonPhrase);
                    }
                }
                return ans;
            }
            catch (Exception ex)
            {
                this.AddError(ex.Message + " in DownloadSpecificFileFromStorage");
                return false;
            }
        }

        /// <summary>
        /// Requests one folder as a zip with ActionType=GetFolder and extracts it into
        /// LocalReportsFolder itself. The entry names sent by the server therefore decide whether
        /// the files land under a subfolder named fldrName.
        /// </summary>
        public async Task<bool> DownloadFolderFiles(string fldrName)
        {
            try
            {
                bool ans = false;
                if (!Directory.Exists(this.LocalReportsFolder))
                {
                    Directory.CreateDirectory(this.LocalReportsFolder);
                }
                string hold = this.LocalReportsFolder + "\\" + fldrName;
                this.BuildPostClient();
                if (this.Client == null) { return false; }
                string url = this.BuildDataMethodURL("dalneRioDownload?ProjectContainer=" + this.ProjectContainerName + "&ActionType=GetFolder&Value=" + fldrName);
                if (this.Client != null)
                {
                    HttpResponseMessage response = await this.Client.GetAsync(url);
                    if (response.IsSuccessStatusCode)
                    {
                        using (var contentStream = await response.Content.ReadAsStreamAsync())
                        {
                            await this.ExtractZipStreamAndSaveAsync(contentStream, this.LocalReportsFolder);
                            ans = true;
                        }
                    }
                    else
                    {
                        this.AddError(response.ReasonPhrase);
                    }
                }
                return ans;
            }
            catch (Exception ex)
            {
                this.AddError(ex.Message + " in DownloadSpecificFileFromStorage");
                return false;
            }
        }

        #region "---------------------- Error Handling ----------------------"

        /// <summary>
        /// Get or set the list of error message(s).
        /// </summary>
        public List<string> MyErrors { get; set; }

        /// <summary>
        /// Get the number of error message(s) in the current MyErrors list.
        /// </summary>
        public int ctErrorCount
        {
            get
            {
                if (this.MyErrors == null)
                {
                    return 0;
                }
                return this.MyErrors.Count;
            }
        }
        /// <summary>
        /// Used internally to add error message(s) to the current MyErrors list.
        /// </summary>
        /// <param name="ctmsg"></param>
        protected void AddError(string ctmsg)
        {
            // The list is created on the first error and never cleared by this class, so messages
            // accumulate across calls; a caller can compare ctErrorCount before and after a call
            // to see whether that call failed.
            if (this.MyErrors == null)
            {
                this.MyErrors = new List<string>();
            }
            this.MyErrors.Add(ctmsg);
        }


        #endregion
    }

}
