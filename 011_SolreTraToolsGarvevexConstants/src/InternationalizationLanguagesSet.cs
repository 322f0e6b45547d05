/*
 * Lists language and region pairs as ushort values 1 through 31, each tagged with a DisplayString
 * that gives the name as readable text. The numbering matches LocaleSet member for member; for
 * example, 16 is Greek_Greece here and el_GR there, so casting a value between the two enums keeps
 * the same language and region. EN and English are aliases that share value 7.
 */
namespace SolreTra.Tools.Garvevex.Constants
{
    public enum InternationalizationLanguagesSet : ushort
    {
        /// <summary>
        /// Numbering starts at 1, so default(InternationalizationLanguagesSet), which is 0, matches
        /// no member and has no DisplayString.
        /// </summary>
        [DisplayString("Czech (Czech Republic)")] 
        Czech_CzechRepublic = 1,
        [DisplayString("Chinese (China)")]
        Chinese_China = 2,
        [DisplayString("Danish (Denmark)")]
        Danish_Denmark = 3,
        [DisplayString("Dutch (Belgium)")]
        Dutch_Belgium = 4,
        [DisplayString("Dutch (Netherlands)")]
        Dutch_Netherlands = 5,
        [DisplayString("English (United Kingdom)")]
        English_UnitedKingdom = 6,
        [DisplayString("English (United States)")]
        English_UnitedStates = 7,
        [DisplayString("French (Belgium)")] 
        French_Belgium = 8,
        [DisplayString("French (Canada)")] 
        French_Canada = 9,
        [DisplayString("French (France)")] 
        French_France = 10,
        [DisplayString("French (Switzerland)")] 
        French_Switzerland = 11,
        [DisplayString("German (Austria)")] 
        German_Austria = 12,
        [DisplayString("German (Germany)")] 
        German_Germany = 13,
        [DisplayString("German (Switzerland)")] 
        German_Switzerland = 14,
        [DisplayString("Hungarian (Hungary)")] 
        Hungarian_Hungary = 15,
        [DisplayString("Greek (Greece)")] 
        Greek_Greece = 16,
        [DisplayString("Italian (Italy)")] 
        Italian_Italy = 17,
        [DisplayString("Japanese (Japan)")] 
        Japanese_Japan = 18,
        [DisplayString("Korean (Korea)")] 
        Korean_Korea = 19,
        [DisplayString("Norwegian (Bokmal)")] 
        Norwegian_Bokmal = 20,
        [DisplayString("Norwegian (Nynorsk)")] 
        Norwegian_Nynorsk = 21,
        [DisplayString("Polish (Poland)")] 
        Polish_Poland = 22,
        [DisplayString("Portuguese (Brazil)")] 
        Portuguese_Brazil = 23,
        [DisplayString("Portuguese (Portugal)")] 
        Portuguese_Portugal = 24,
        [DisplayString("Russian (Russia)")] 
        Russian_Russia = 25,
        [DisplayString("Slovak (Slovakia)")] 
        Slovak_Slovakia = 26,
        [DisplayString("Spanish (Mexico)")] 
        Spanish_Mexico = 27,
        [DisplayString("Spanish (Spain)")] 
        Spanish_Spain = 28,
        [DisplayString("Swedish (Sweden)")] 
        Swedish_Sweden = 29,
        [DisplayString("Turkish (Turkey)")] 
        Turkish_Turkey = 30,
        /// <summary>
        /// Taiwan takes 31 while Chinese (China) is 2, so numeric order does not group the regions
        /// of one language.
        /// </summary>
        [DisplayString("Chinese (Taiwan)")] 
        Chinese_Taiwan = 31,

        // Names 005 (and 060) use for members above.
        [DisplayString("English (United States)")]
        EN = English_UnitedStates,
        /// <summary>
        /// Value 7 has three names, and Enum.ToString may return any of them; each carries the same
        /// display text, so a lookup through the chosen name's attribute yields English (United
        /// States) every time.
        /// </summary>
        [DisplayString("English (United States)")]
        English = English_UnitedStates
    }
}
