/*
 * Builds comma-separated text in memory and writes it to disk. Callers call AddRow and then assign
 * cells through the string indexer. Columns appear in the order they are first assigned. Export
 * writes a header of those columns, then one line per row, and leaves a cell empty where a row
 * lacks that column. ExportToFile adds an extension when needed and shows file errors as error
 * dialogs instead of throwing.
 */
namespace Evvedor.Ui.Utility
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.IO;
    using System.Text;
    using System.Text.RegularExpressions;
    using Evvedor.Ui.Properties;
    using Evvedor.Ui.View;

    public class CsvExport
    {
        private readonly List<string> columns = new List<string>();
        private readonly List<Dictionary<string, object>> rows = new List<Dictionary<string, object>>();

        /// <summary>
        /// The last added row, or null before the first AddRow, when indexing at -1 throws and the
        /// exception is caught.
        /// </summary>
        public Dictionary<string, object> CurrentRow
        {
            get
            {
                try
                {
                    return rows[rows.Count - 1];
                }
                catch (ArgumentOutOfRangeException)
                {
                    return null;
                }
            }
        }

        /// <summary>
        /// Write-only cell setter; AddRow must come first, because with no rows CurrentRow is null
        /// and the assignment throws.
        /// </summary>
        public object this[string column]
        {
            set
            {
                if (!this.columns.Contains(column))
                {
                    this.columns.Add(column);
                }

                this.CurrentRow[column] = value;
            }
        }

        /// <summary>
        /// Each character outside the allowed class becomes an underscore, and runs of underscores
        /// collapse to one, so "a::b" becomes "a__b" and then "a_b".
        /// </summary>
        public static string FormatFileName(string fileName)
        {
            string newfileName = Regex.Replace(fileName, @"[^0-9a-zA-Z-_.\s]", "_");
           return Regex.Replace(newfileName, @"_+", "_");
        }

        public void AddRow()
        {
            this.rows.Add(new Dictionary<string, object>());
        }

        public string Export()
        {
            // Every header field and cell is followed by a comma, so each line ends with a
            // trailing comma; columns A and B give "A,B,".
            var result = new StringBuilder();
            foreach (string col in this.columns)
            {
                result.Append(col).Append(",");
            }

            result.AppendLine();
            foreach (var row in this.rows)
            {
                foreach (string col in this.columns)
                {
                    object value;
                    // TryGetValue leaves value null for a column this row never set, and
                    // MakeValueCsvFriendly turns null into an empty cell.
                    row.TryGetValue(col, out value);
                    result.Append(MakeValueCsvFriendly(value)).Append(",");
                }

                result.AppendLine();
            }

            return result.ToString();
        }

        public void ExportToFile(string path, string defaultExtn)
        {
            try
            {
                string extn = Path.GetExtension(path);
                // The path is kept when its extension is .csv in any letter case; otherwise
                // defaultExtn is appended, so with "csv", "report" becomes "report.csv" and
                // "report.txt" becomes "report.txt.csv".
                path = !string.IsNullOrEmpty(extn) && extn.ToLower(CultureInfo.InvariantCulture) == ".csv" ? path : string.Format("{0}.{1}", path, defaultExtn);
                // WriteAllText replaces an existing file. DirectoryNotFoundException is caught
                // before IOException because it derives from it and would otherwise get the
                // generic IO message.
                File.WriteAllText(path, this.Export());
            }
            catch (DirectoryNotFoundException)
            {
                NotificationDialog messageDialog = new NotificationDialog(Resource.SAM_EXCEPTION_TITLE, Resource.SAM_EXPORT_HISTORY_DIRECTORY_NOT_FOUND, UiHelper.DialogType.Error);
                messageDialog.ShowMessage();
            }
            catch (IOException)
            {
                NotificationDialog messageDialog = new NotificationDialog(Resource.SAM_EXCEPTION_TITLE, Resource.SAM_EXPORT_HISTORY_IOEXCEPTION, UiHelper.DialogType.Error);
                messageDialog.ShowMessage();
            }
            catch (System.Security.SecurityException)
            {
                NotificationDialog messageDialog = new NotificationDialog(Resource.SAM_EXCEPTION_TITLE, Resource.SAM_EXPORT_HISTORY_SECURITYEXCEPTION, UiHelper.DialogType.Error);
                messageDialog.ShowMessage();
            }
            catch (Exception)
            {
                NotificationDialog messageDialog = new NotificationDialog(Resource.SAM_EXCEPTION_TITLE, Resource.SAM_EXPORT_HISTORY_UNKNOWN_ERROR, UiHelper.DialogType.Error);
                messageDialog.ShowMessage();
            }
        }

        /// <summary>
        /// Null or whitespace-only values become empty. Text containing a comma or a double quote
        /// is wrapped in quotes with each inner quote doubled, so say "hi", ok is written as "say
        /// ""hi"", ok".
        /// </summary>
        private static string MakeValueCsvFriendly(object value)
        {
            if (string.IsNullOrWhiteSpace(Convert.ToString(value)))
            {
                return string.Empty;
            }

            string output = value.ToString();
            if (output.Contains(",") || output.Contains("\""))
            {
                output = '"' + output.Replace("\"", "\"\"") + '"';
            }

            return output;
        }
    }
}
