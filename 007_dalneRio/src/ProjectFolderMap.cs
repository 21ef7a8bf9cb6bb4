/*
 * Plain data types that describe a project directory as root file names plus one level of
 * subfolders, each with its file names.
 */
using System.Collections.Generic;

namespace dalneRio
{
    public class ProjectFolder
    {
        public string FolderName { get; set; }

        public List<string> Files { get; set; }
    }

    public class ProjectFolderMap
    {
        public string ProjectName { get; set; }

        public List<string> RootFiles { get; set; }

        public List<ProjectFolder> RootFolders { get; set; }
    }
}
