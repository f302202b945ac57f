/*
 * Returns the first path that does not exist, inserting the suffix and then an index before the
 * extension. For C:\a\report.txt with suffix "_x" it tries report_x.txt, then report_x1.txt,
 * report_x2.txt and so on up to max. If all max+1 candidates exist it throws.
 */
using System;
using System.IO;

namespace LorviLin.Common.FileIO
{
    public static class NameFinder
    {
        public static string FindAvailableFilePath(FileInfo file, int max, string suffix = "", string indexFormat = "{0}")
        {
            string extension = file.Extension;
            int indexOfExtension = file.FullName.LastIndexOf(extension);

            for (int i = 0; i <= max; i++)
            {
                string appliedName = file.FullName;

                if (i != 0)
                {
                    string suffixIndex = String.Format(indexFormat, i);
                    appliedName = appliedName.Insert(indexOfExtension, suffixIndex);
                }

                // Inserting at the same position after the index puts the suffix before it, so
                // "_x" and 1 give report_x1.txt.
                appliedName = appliedName.Insert(indexOfExtension, suffix);

                if (!File.Exists(appliedName))
                    return appliedName;
            }

            throw new InvalidOperationException("Cannot find an appropriate name");
        }
    }
}
