namespace Evvedor.Ui.Comparer
{
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// Orders version strings part by part ("1.10" after "1.9"); parts that are no numbers are
    /// compared as text, and missing parts count as 0.
    /// </summary>
    public class VersionCompare : IComparer<string>
    {
        public int Compare(string x, string y)
        {
            string[] left = (x ?? string.Empty).Split('.');
            string[] right = (y ?? string.Empty).Split('.');
            for (int i = 0; i < Math.Max(left.Length, right.Length); i++)
            {
                string l = i < left.Length ? left[i].Trim() : "0";
                string r = i < right.Length ? right[i].Trim() : "0";
                int result = long.TryParse(l, out long ln) && long.TryParse(r, out long rn)
                    ? ln.CompareTo(rn)
                    : string.Compare(l, r, StringComparison.OrdinalIgnoreCase);
                if (result != 0)
                {
                    return result;
                }
            }
            return 0;
        }
    }
}
