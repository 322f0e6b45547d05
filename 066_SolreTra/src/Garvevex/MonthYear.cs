/*
 * Holds a month and year with a flag, set once through the constructors, and compares instances by
 * all three values.
 */
namespace SolreTra.Garvevex
{

    public class MonthYear
    {
        public MonthYear(int month, int year, bool isExists)
        {
            Month = month;
            Year = year;
            IsExists = isExists;
        }

        //Overloaded
        public MonthYear(int month, int year)
            : this(month, year, false)
        {
        }

        public int Month { get; private set; }

        public int Year { get; private set; }

        public bool IsExists { get; private set; }

        public override bool Equals(object other)
        {
            var realOther = other as MonthYear;

            if (realOther == null)
            {
                return false;
            }

            if (!(Month.Equals(realOther.Month) && Year.Equals(realOther.Year)))
            {
                return false;
            }

            // Month and year matching is not enough: instances that differ only in IsExists are
            // unequal.
            return IsExists == realOther.IsExists;
        }

        public override int GetHashCode()
        {
            // Hashes the year text joined to the month, so year 2024 and month 3 hash as "20243",
            // ignoring IsExists.
            return (Year.ToString() + Month).GetHashCode();
        }
    }
}
