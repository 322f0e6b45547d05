/*
 * Holds a time as four optional byte parts: hours, minutes, seconds and hundredths, where a null
 * part is written as '*'. ToString and Parse use the same dot-separated form, so "9.*.5.0" stands
 * for hours 9, no minutes, seconds 5 and hundredths 0 in both directions. Equality compares every
 * part and counts two nulls as equal.
 */
using System;
using System.Globalization;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.Objects
{
    public struct Time
    {
        #region Locals.
        public readonly Byte? Hours;
        public readonly Byte? Minutes;
        public readonly Byte? Seconds;
        public readonly Byte? Hundredths;
        #endregion

        #region Constructors.
        public Time(Byte? hours, Byte? minutes, Byte? seconds, Byte? hundredths)
        {
            Hours = hours;
            Minutes = minutes;
            Seconds = seconds;
            Hundredths = hundredths;
        }
        #endregion

        #region Operators.
        public static Boolean operator == (Time a, Time b)
        {
            // Casting to Int32? uses lifted equality: null equals null, and null differs from any
            // value, including 0.
            return
                (Int32?)a.Hours == (Int32?)b.Hours &&
                (Int32?)a.Minutes == (Int32?)b.Minutes &&
                (Int32?)a.Seconds == (Int32?)b.Seconds &&
                (Int32?)a.Hundredths == (Int32?)b.Hundredths
            ;
        }
        public static Boolean operator != (Time a, Time b)
        {
            return !(a == b);
        }
        public override Boolean Equals(object obj)
        {
            // The type test makes a boxed Time compare by value, while anything else, including
            // null, compares unequal.
            return obj is Time && (Time)obj == this;
        }
        public override Int32 GetHashCode()
        {
            // Each step computes 32 * hash + part, and overflow wraps. A null part hashes to 0, so
            // Zero goes 13 → 416 → 13312 → 425984 → 13631488.
            unchecked
            {
                Int32 hash = 13;
                hash += (hash * 31) + Hours.GetHashCode();
                hash += (hash * 31) + Minutes.GetHashCode();
                hash += (hash * 31) + Seconds.GetHashCode();
                hash += (hash * 31) + Hundredths.GetHashCode();
                return hash;
            }
        }
        #endregion

        #region Public Methods.
        public override String ToString()
        {
            // Invariant culture keeps the digits free of locale formatting.
            return (Hours != null ? Hours.Value.ToString(CultureInfo.InvariantCulture) : "*") + "." +
                   (Minutes != null ? Minutes.Value.ToString(CultureInfo.InvariantCulture) : "*") + "." +
                   (Seconds != null ? Seconds.Value.ToString(CultureInfo.InvariantCulture) : "*") + "." +
                   (Hundredths != null ? Hundredths.Value.ToString(CultureInfo.InvariantCulture) : "*")
                   ;
        }
        #endregion

        #region Static Public Methods.
        /// <summary>
        /// A null string gives null rather than an exception. A part that is neither '*' nor
        /// accepted by TryToByte throws.
        /// </summary>
        public static Time? Parse(String time)
        {
            if (time == null)
                return null;

            Byte hours = 0;
            Boolean hoursInited = false;
            Byte minutes = 0;
            Boolean minutesInited = false;
            Byte seconds = 0;
            Boolean secondsInited = false;
            Byte hundredths = 0;
            Boolean hundredthsInited = false;

            // The first four dot-separated pieces map to hours, minutes, seconds and hundredths.
            // For example, "12.30.*.*" parses to Time(12, 30, null, null).
            String[] pieces = time.Split('.');
            if (pieces[0] != "*")
                if (!pieces[0].TryToByte(out hours))
                    throw new Exception("Unable to parse the hours in a ClassData Time.");
                else
                    hoursInited = true;
            if (pieces[1] != "*")
                if (!pieces[1].TryToByte(out minutes))
                    throw new Exception("Unable to parse the minutes in a ClassData Time.");
                else
                    minutesInited = true;
            if (pieces[2] != "*")
                if (!pieces[2].TryToByte(out seconds))
                    throw new Exception("Unable to parse the seconds in a ClassData Time.");
                else
                    secondsInited = true;
            if (pieces[3] != "*")
                if (!pieces[3].TryToByte(out hundredths))
                    throw new Exception("Unable to parse the hundredths of seconds in a ClassData Time.");
                else
                    hundredthsInited = true;

            return new Time(
                hoursInited ? (Byte?)hours : null,
                minutesInited ? (Byte?)minutes : null,
                secondsInited ? (Byte?)seconds : null,
                hundredthsInited ? (Byte?)hundredths : null
            );
        }
        #endregion

        #region Static Public Locals.
        public static readonly Time Zero = new Time(0, 0, 0, 0);
        #endregion
    }
}
