/*
 * Gives the same 31 language and region choices as InternationalizationLanguagesSet, by the same
 * ushort numbers 1 through 31, but named as locale codes written with an underscore. Each
 * DisplayString repeats its member's name, except the English alias, whose text is en_US.
 */
namespace SolreTra.Tools.Garvevex.Constants
{
    public enum LocaleSet : ushort
    {
        /// <summary>
        /// No member has value 0, so an unset or default LocaleSet names no locale.
        /// </summary>
        [DisplayString("cs_CZ")] 
        cs_CZ = 1,
        [DisplayString("zh_CN")] 
        zh_CN = 2,
        [DisplayString("da_DK")] 
        da_DK = 3,
        [DisplayString("nl_BE")] 
        nl_BE = 4,
        [DisplayString("nl_NL")] 
        nl_NL = 5,
        [DisplayString("en_GB")] 
        en_GB = 6,
        [DisplayString("en_US")] 
        en_US = 7,
        [DisplayString("fr_BE")] 
        fr_BE = 8,
        [DisplayString("fr_CA")] 
        fr_CA = 9,
        [DisplayString("fr_FR")] 
        fr_FR = 10,
        [DisplayString("fr_CH")] 
        fr_CH = 11,
        [DisplayString("de_AT")] 
        de_AT = 12,
        [DisplayString("de_DE")] 
        de_DE = 13,
        [DisplayString("de_CH")] 
        de_CH = 14,
        [DisplayString("hu_HU")] 
        hu_HU = 15,
        [DisplayString("el_GR")] 
        el_GR = 16,
        [DisplayString("it_IT")] 
        it_IT = 17,
        [DisplayString("ja_JP")] 
        ja_JP = 18,
        [DisplayString("ko_KR")] 
        ko_KR = 19,
        [DisplayString("nb_NO")] 
        nb_NO = 20,
        [DisplayString("nn_NO")] 
        nn_NO = 21,
        [DisplayString("pl_PL")] 
        pl_PL = 22,
        [DisplayString("pt_BR")] 
        pt_BR = 23,
        [DisplayString("pt_PT")] 
        pt_PT = 24,
        [DisplayString("ru_RU")] 
        ru_RU = 25,
        [DisplayString("sk_SK")] 
        sk_SK = 26,
        [DisplayString("es_MX")] 
        es_MX = 27,
        [DisplayString("es_ES")] 
        es_ES = 28,
        [DisplayString("sv_SE")] 
        sv_SE = 29,
        [DisplayString("tr_TR")] 
        tr_TR = 30,
        /// <summary>
        /// zh_TW is 31, far from zh_CN at 2, so sorting by number does not keep a language's
        /// regions together.
        /// </summary>
        [DisplayString("zh_TW")] 
        zh_TW = 31,

        // Names 005 (and 060) use for members above.
        [DisplayString("en_US")]
        English = en_US
    }
}
