/*
 * Adds a timestamping extension for file names and a plain token type that holds url, key and
 * timestamp strings.
 */
using System;
using System.IO;

namespace connectplusDP
{
    // Extension that appends a timestamp to a file name
    public static class MyExtensions
    {
        public static string AppendTimeStamp(this string fileName)
        {
            // Any directory part is dropped, so "report.txt" becomes "report", then 17 digits of
            // local time, then ".txt".
            return Path.GetFileNameWithoutExtension(fileName)
                   + DateTime.Now.ToString("yyyyMMddHHmmssfff")
                   + Path.GetExtension(fileName);
        }
    }

    public class RequestToken
    {
        public string url { get; set; }
        public string key { get; set; }
        public string timestamp { get; set; }
    }
}
