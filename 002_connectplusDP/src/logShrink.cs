/*
 * Moves older websync log files from a log folder into dated subfolders under LogArchive, creating
 * those folders as needed.
 */
using System;
using System.IO;
using System.Linq;

namespace connectplusDP
{
    public class LogShrink
    {
        public string folderpath { get; set; }
        public DateTime time { get; set; }
        public string path { get; set; }

        public LogShrink(string folderpath)
        {
            path = folderpath;
            this.folderpath = folderpath;
            this.folderpath += "\\LogArchive\\";
            time = DateTime.Now;
        }

        public bool shrinkLogFiles()
        {
            try
            {
                // Only files directly in the folder are listed, oldest write first; LogArchive is
                // a subfolder and is not scanned.
                var logs = new DirectoryInfo(path).GetFiles().OrderBy(f => f.LastWriteTime).ToList<FileInfo>();
                if (!Directory.Exists(folderpath))
                {
                    Directory.CreateDirectory(folderpath);
                }
                foreach (FileInfo log in logs)
                {
                    // Age is whole days between creation time and today's midnight: a file created
                    // three days ago at 10:00 gives 2.58, floored to 2, and is moved, while one
                    // created two days ago at 10:00 gives 1 and stays.
                    double diff = Math.Floor(Math.Abs((log.CreationTime - DateTime.Now.Date).TotalDays));
                    // The file named websync_log itself is never moved, and the name match is
                    // case-sensitive.
                    if (diff > 1 && Path.GetFileNameWithoutExtension(log.Name) != "websync_log" && log.Name.Contains("websync"))
                    {
                        string date = log.CreationTime.ToString("dd-MMM-yyyy");
                        string pathtocreate = folderpath + "\\" + date;

                        if (!Directory.Exists(pathtocreate))
                        {
                            Directory.CreateDirectory(pathtocreate);
                        }
                        if (File.Exists(log.FullName))
                        {
                            // Ticks are appended after the extension so repeated names in one
                            // dated folder do not collide.
                            File.Move(log.FullName, pathtocreate + "\\" + log.Name + DateTime.Now.Ticks);
                        }


                    }
                }
            }
            catch (Exception )
            {
                // Errors are rethrown, so true is returned only when every matching file was
                // moved.
                throw;
            }
            return true;
        }
    }
}
