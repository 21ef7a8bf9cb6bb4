/*
 * Reads local text files and describes a local project directory in two shapes: as a
 * ProjectFolderMap, or as a list of galretiaFolderItem entries, the same type the cloud mapping
 * call returns. Both listings read only the root folder's files and its first-level subfolders,
 * and they record names rather than paths. Exceptions are caught and recorded in MyErrors, and
 * null or an empty string is returned instead.
 */
using System;
using System.Collections.Generic;
using System.IO;
using ctxCore.Models;
namespace dalneRio
{
    public class ProjectLocalStorage
    {
        /// <summary>
        /// Returns the whole text, or "" when the file is missing, holds only whitespace, or cannot
        /// be read. Callers can tell these cases apart only through ctErrorCount, which rises only
        /// for the read failure.
        /// </summary>
        public String ReadTextFromFile(String FullPath)
        {
            try
            {
                if (File.Exists(FullPath))
                {
                    string ans = "";
                    using (StreamReader readtext = new StreamReader(FullPath))
                    {
                        ans = readtext.ReadToEnd();
                    }
                    if (!String.IsNullOrWhiteSpace(ans))
                    {
                        return ans;
                    }
                }
                return "";
            }
            catch (Exception ex)
            {
                this.AddError(ex.Message + " in ReadTextFromFile");
                return "";
            }
        }


        /// <summary>
        /// Returns null when rootFolder does not exist or listing fails; ProjectName is the root
        /// folder's own name. RootFiles and RootFolders stay null when there are no files or no
        /// subfolders, and a subfolder with no files keeps Files null. Files deeper than the first
        /// subfolder level are not listed.
        /// </summary>
        public ProjectFolderMap GetLocalFolderMap(string rootFolder)
        {
            try
            {
                ProjectFolderMap ans = null;
                if (Directory.Exists(rootFolder))
                {
                    ans = new ProjectFolderMap();

                    ProjectFolder fldr;
                    DirectoryInfo dflt = new DirectoryInfo(rootFolder);
                    ans.ProjectName = dflt.Name;
                    FileInfo fileI;
                    string[] file_entries = Directory.GetFiles(rootFolder, "*.*", SearchOption.TopDirectoryOnly);
                    if (file_entries != null && file_entries.Length > 0)
                    {
                        if (ans.RootFiles == null)
                        {
                            ans.RootFiles = new List<string>();
                        }
                        foreach (string fileName in file_entries)
                        {
                            fileI = new FileInfo(fileName);
                            ans.RootFiles.Add(fileI.Name);
                        }
                    }

                    string[] folder_entries = Directory.GetDirectories(rootFolder);
                    if (folder_entries != null && folder_entries.Length > 0)
                    {
                        foreach (string folderName in folder_entries)
                        {
                            dflt = new DirectoryInfo(folderName);
                            fldr = new ProjectFolder();
                            fldr.FolderName = dflt.Name;
                            // Reuses file_entries for this subfolder's files, reading only the
                            // subfolder's top level.
                            file_entries = Directory.GetFiles(folderName, "*.*", SearchOption.TopDirectoryOnly);
                            foreach (string fileName in file_entries)
                            {
                                if (fldr.Files == null)
                                {
                                    fldr.Files = new List<string>();
                                }
                                fileI = new FileInfo(fileName);
                                fldr.Files.Add(fileI.Name);
                            }

                            if (ans.RootFolders == null)
                            {
                                ans.RootFolders = new List<ProjectFolder>();
                            }
                            ans.RootFolders.Add(fldr);
                        }
                    }
                }
                return ans;
            }
            catch (Exception ex)
            {
                this.AddError(ex.Message + " in GetLocalFolderMap");
                return null;
            }
        }


        /// <summary>
        /// Unlike GetLocalFolderMap, a missing rootFolder yields an empty list rather than null, so
        /// null means an exception. When the root exists, the first element describes the root
        /// itself, followed by one element per first-level subfolder; only position separates the
        /// root from a subfolder. Example: root "proj" with a.txt and subfolder "img" holding b.png
        /// gives [proj: a.txt], [img: b.png].
        /// </summary>
        public List<galretiaFolderItem> GetLocalStorageMappings(string rootFolder)
        {
            try
            {
                List<galretiaFolderItem> ans = new List<galretiaFolderItem>();
                if (Directory.Exists(rootFolder))
                {
                    galretiaFolderItem fldr;
                    galretiaFileItem fitem, hold;
                    DirectoryInfo dflt = new DirectoryInfo(rootFolder);
                    fldr = new galretiaFolderItem();
                    fldr.Name = dflt.Name;

                    FileInfo fileI;
                    string[] file_entries = Directory.GetFiles(rootFolder, "*.*", SearchOption.TopDirectoryOnly);
                    if (file_entries != null && file_entries.Length > 0)
                    {
                        // Items stays null for a folder with no files, the same as in the
                        // subfolder case below.
                        fldr.Items = new List<galretiaFileItem>();
                        foreach (string fileName in file_entries)
                        {
                            fileI = new FileInfo(fileName);
                            hold = new galretiaFileItem();
                            hold.Name = fileI.Name;
                            fldr.Items.Add(hold);
                        }
                    }
                    ans.Add(fldr);

                    string[] folder_entries = Directory.GetDirectories(rootFolder);
                    if (folder_entries != null && folder_entries.Length > 0)
                    {
                        foreach (string folderName in folder_entries)
                        {
                            dflt = new DirectoryInfo(folderName);
                            fldr = new galretiaFolderItem();
                            fldr.Name = dflt.Name;
                            file_entries = Directory.GetFiles(dflt.FullName, "*.*", SearchOption.TopDirectoryOnly);
                            if (file_entries != null && file_entries.Length > 0)
                            {
                                fldr.Items = new List<galretiaFileItem>();
                                foreach (string fileName in file_entries)
                                {
                                    fileI = new FileInfo(fileName);
                                    fitem = new galretiaFileItem();
                                    fitem.Name = fileI.Name;
                                    fldr.Items.Add(fitem);
                                }
                            }

                            ans.Add(fldr);
                        }
                    }
                }
                return ans;
            }
            catch (Exception ex)
            {
                this.AddError(ex.Message + " in GetLocalStorageMap");
                return null;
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
            // MyErrors stays null until the first failure, which is why ctErrorCount checks for
            // null.
            if (this.MyErrors == null)
            {
                this.MyErrors = new List<string>();
            }
            this.MyErrors.Add(ctmsg);
        }


        #endregion
    }
}
