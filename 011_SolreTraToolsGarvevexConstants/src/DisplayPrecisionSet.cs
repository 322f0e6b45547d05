/*
 * Codes display precision as ushort steps where each increase of one makes the rounding unit ten
 * times coarser, from millionths at 0 through units at 6 to millions at 12.
 */
using SolreTra.Tools.Garvevex.Constants.Common;

namespace SolreTra.Tools.Garvevex.Constants
{
    public enum DisplayPrecisionSet : ushort
    {
        _1000000ths = 0,
        _100000ths = 1,
        _10000ths = 2,
        _1000ths = 3,
        _100ths = 4,
        _10ths = 5,
        _1s = 6,
        _10s = 7,
        _100s = 8,
        _1000s = 9,
        _10000s = 10,
        _100000s = 11,
        _1000000s = 12,

        // Names 005 (and 060) use for members above.
        PrecisionSix = _1000000ths,
        PrecisionFive = _100000ths,
        PrecisionFour = _10000ths,
        PrecisionThree = _1000ths,
        PrecisionTwo = _100ths,
        PrecisionOne = _10ths,
        /// <summary>
        /// Zero marks value 6 (whole units); the Precision and Minus aliases count decimal places
        /// either side, e.g. PrecisionTwo is 4 (hundredths), MinusTwo is 8 (hundreds).
        /// </summary>
        Zero = _1s,
        MinusOne = _10s,
        MinusTwo = _100s,
        MinusThree = _1000s,
        MinusFour = _10000s,
        MinusFive = _100000s,
        MinusSix = _1000000s
    }
}
