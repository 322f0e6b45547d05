/*
 * Defines a set of measurement-unit codes stored as 16-bit unsigned values, so each member
 * converts to and from a ushort with a plain cast. Every value is given explicitly, so reordering
 * or inserting members never shifts an existing code, and any new member needs a value not already
 * used. The numbering starts at 0 and has gaps, then continues in blocks starting at 512, 40000
 * and 47808. The enum only names codes; nothing here converts a quantity from one unit to another.
 */
namespace SolreTra.Tools.Garvevex.Constants
{
    /// <summary>
    /// With ushort as the underlying type, every value must lie in 0..65535; the largest here,
    /// 47815, fits. A cast such as (UnitSet)255 still compiles and gives a value with no name, for
    /// which Enum.IsDefined returns false and ToString returns "255".
    /// </summary>
    public enum UnitSet : ushort
    {
        /// <summary>
        /// Because this is value 0, it is also default(UnitSet), so an unset field or a new array
        /// element of this type reads as SqMeter and not as a separate empty value.
        /// </summary>
        SqMeter = 0,

        SqFt = 1,

        Ma = 2,

        A = 3,

        Ohm = 4,

        V = 5,

        Kv = 6,

        /// <summary>
        /// Several names repeat with the code appended (Mv_7, Mv_124, Mv_545, and likewise Pf,
        /// Tonh, Ms, Mw, Mohm, Wb, Mg, Ntu, Kvarh, Jh, Mgl, Kwkw). The suffix keeps each identifier
        /// unique, but each one is a different code, so a comparison must name the exact member.
        /// </summary>
        Mv_7 = 7,

        Va = 8,

        Kva = 9,

        Mva = 10,

        Var = 11,

        Kvar = 12,

        Mvar = 13,

        DegPhase = 14,

        Pf_15 = 15,

        J = 16,

        Kj = 17,

        Wh = 18,

        Kwh = 19,

        Btu = 20,

        Thm = 21,

        Tonh_22 = 22,

        Jkg = 23,

        BtulbDryAir = 24,

        Cph = 25,

        Cpm = 26,

        Hz = 27,

        GramWaterkg = 28,

        Rh = 29,

        Mm = 30,

        M = 31,

        In = 32,

        Ft = 33,

        WsqFt = 34,

        WsqMeter = 35,

        Lm = 36,

        Lx = 37,

        FtCandles = 38,

        Kg = 39,

        Lbm = 40,

        /// <summary>
        /// This is a different code from TonsRefr (52), Tonne (320) and the Tonnes block (379 to
        /// 391), so matching this member never matches any of those.
        /// </summary>
        Tons = 41, // ALSO CALLED 2,000 LB TON

        Kgs = 42,
        
        Kgmin = 43,

        Kgh = 44,

        Lbmmin = 45,

        Lbmh = 46,

        W = 47,

        Kw = 48,

        Mw_49 = 49,

        Btuh = 50,

        Hp = 51,

        /// <summary>
        /// Its note gives 12,000 Btu/h, against 15,000 for CoolingTowerTons (342), so the two codes
        /// are not interchangeable. For example, 100 of this unit is 1,200,000 Btu/h, which equals
        /// 80 of the other.
        /// </summary>
        TonsRefr = 52, // REFRIGERATION TON - 12,000 BTU/h

        Pa = 53,

        Kpa = 54,

        Bar = 55,

        Psi = 56,

        CmWc = 57,

        InWc = 58,

        MmHg = 59,

        CmHg = 60,

        InHg = 61,

        DegC = 62,

        K = 63,

        DegF = 64,

        DegreeDaysC = 65,

        DegreeDaysF = 66,

        Years = 67,

        Months = 68,

        Weeks = 69,

        Days = 70,

        Hours = 71,

        Minutes = 72,

        Seconds = 73,

        Ms_74 = 74,

        Kmh = 75,

        Fts = 76,

        Ftmin = 77,

        Mph = 78,

        CuFt = 79,

        CuMeter = 80,

        ImpGal = 81, // IMPERIAL GALLONS

        L = 82,

        Gal = 83, // US GALLONS

        Cfm = 84,

        /// <summary>
        /// The name has no time suffix, but its note marks it as a per-second rate. CuMeter (80) is
        /// a separate code, and the per-minute rate is CuMetermin (165).
        /// </summary>
        CuMeters = 85, // CUBIC METERS PER SECOND

        ImpGpm = 86, // IMPERIAL GALLONS PER MINUTE

        Ls = 87,

        Lmin = 88,

        Gpm = 89,

        DegAngular = 90,

        DegCh = 91,

        DegCmin = 92,

        DegFh = 93,

        DegFmin = 94,

        /// <summary>
        /// This member and those at 98 and 40000 to 40003 are named only by an underscore and their
        /// value, so ToString gives that text, for example "__95".
        /// </summary>
        __95 = 95,

        Ppm = 96,

        Ppb = 97, // PARTS PER BILLION

        __98 = 98,

        Percentsec = 99,

        PerMin = 100,

        PerSec = 101,

        PsidegF = 102,

        Radian = 103,

        Rpm = 104, // REVOLUTIONS PER MINUTE

        /// <summary>
        /// The ten currency codes run without gaps from 105 to 114, so Currency n is 104 + n. For
        /// example, (UnitSet)(104 + 4) is Currency4, while 104 + 11 lands on SqIn (115).
        /// </summary>
        Currency1 = 105,
        
        Currency2 = 106,
        
        Currency3 = 107,
        
        Currency4 = 108,
        
        Currency5 = 109,
        
        Currency6 = 110,
        
        Currency7 = 111,
        
        Currency8 = 112,
        
        Currency9 = 113,
        
        Currency10 = 114,

        SqIn = 115, // SQUARE INCH

        SqCm = 116,

        Btulb = 117,

        Cm = 118,

        LbsMasssec = 119,

        DeltaDegF = 120,

        DeltaDegK = 121,

        Kohm = 122,

        Mohm_123 = 123,

        Mv_124 = 124,

        Kjkg = 125,

        Mj = 126,

        Jk = 127,

        JkgK = 128,

        Khz = 129,

        Mhz = 130,

        PerHour = 131,

        Mw_132 = 132,

        Hpa = 133,

        Mbar = 134,

        CuMeterh = 135,

        Lh = 136,

        KwhsqMeter = 137,

        KwhsqFt = 138,

        MjsqMeter = 139,

        MjsqFt = 140,

        WsqMeterK = 141,

        CuFts = 142, // CUBIC FEET PER SECOND

        Obscurationft = 143,

        Obscurationm = 144,

        Mohm_145 = 145,

        /// <summary>
        /// Mwh (146) and Mwhr (205) are separate codes, as are Wh (18) and Whr (203), and Kwh (19)
        /// and Kwhr (204). A check against one of these never accepts its partner.
        /// </summary>
        Mwh = 146, // MEGAWATT HOURS (NOT EQ. TO MEGAWATTS)

        Kbtu = 147, // KILO BTU = 1,000 BTU

        Mbtu = 148, // MEGA BTU = 1,000,000 BTU

        KjkgDryAir = 149,

        MjkgDryAir = 150,

        Kjk = 151,

        Mjk = 152,

        N = 153,

        Gs = 154,

        Gmin = 155,

        Tonh_156 = 156,

        /// <summary>
        /// Using the factors in the notes, 12 Kbtuh equal one TonsRefr (12,000 Btu/h) and 15 Kbtuh
        /// equal one CoolingTowerTons (15,000 Btu/h).
        /// </summary>
        Kbtuh = 157, // KILO BTU/h = 1,000 BTU/h

        HundredthsOfSec = 158,

        Ms_159 = 159,

        NM = 160,

        Mms = 161,

        Mmmin = 162,

        Mmin = 163,

        Mh = 164,

        CuMetermin = 165, // CUBIC METERS PER MINUTE

        Mss = 166,

        Am = 167,

        AsqM = 168,

        AM = 169,

        F = 170,

        H = 171,

        OhmM = 172,

        S = 173,

        Sm = 174,

        T = 175,

        Vk = 176,

        Vm = 177,

        Wb_178 = 178,

        Cd = 179,

        CdsqM = 180,

        Kh = 181,

        Kmin = 182,

        JS = 183,

        Rads = 184,

        SqMn = 185,

        KgcuMeter = 186,

        NS = 187,

        Nm = 188,

        Wmk = 189,

        Us = 190,

        CuFth = 191, // CUBIC FEET PER HOUR

        Gph = 192, // GALLONS PER HOUR

        Km = 193,

        Um = 194,

        G = 195,

        Mg_196 = 196,

        Ml = 197,

        Mls = 198,

        Db = 199,

        Dbmv = 200,

        Dbv = 201,

        Ms_202 = 202,

        Whr = 203,

        Kwhr = 204,

        Mwhr = 205,

        MmWc = 206,

        O = 207,

        Gg = 208,

        Kgkg = 209,

        Gkg = 210,

        Mgg = 211,

        Mgkg = 212,

        Gml = 213,

        Gl = 214,

        Mgl_215 = 215,

        Ugl = 216,

        GcuMeter = 217,

        MgcuMeter = 218,

        UgcuMeter = 219,

        NgcuMeter = 220,

        GcuCm = 221,

        Bq = 222,

        Kbq = 223,

        Mbq = 224,

        Gy = 225,

        Mgy = 226,

        Ugy = 227,

        Sv = 228,

        Msv = 229,

        Usv = 230,

        Usvh = 231,

        Dba = 232,

        Ntu_233 = 233,

        Ph = 234,

        GsqMeter = 235,

        Mink = 236,

        OhmMSqM = 237,

        As = 238,

        Vah = 239,

        Kvah = 240,

        Mvah = 241,

        Varh = 242,

        Kvarh_243 = 243,

        Mvarh = 244,

        VSqH = 245,

        ASqH = 246,

        Jh_247 = 247,

        CuFtd = 248,

        CuMd = 249,

        WhcuM = 250,

        JcuM = 251,

        Mole = 252,

        Pas = 253,

        MstdCuFtmin = 254,

        /// <summary>
        /// From here to 441 the numbering skips codes such as 255, 257, 269 and 273, which have no
        /// member.
        /// </summary>
        Bytes = 256,

        Counts = 258,

        People = 259,

        Cfmperson = 260,

        Lperson = 261,

        MindegSq = 262,

        Kwmin = 263,

        Open = 264,

        Closed = 265,

        FlowcCfm = 266,

        FlowcCuMetersh = 267,

        FlowcLs = 268,

        Entries = 270,

        KFactor = 271,

        Custom = 272,
        
        Acre = 274,

        Atmosphere = 275,

        CuIn = 276, // CUBIC INCH

        Degs = 278,

        FtWc = 279,

        Ftlb = 280,

        Fnu = 281,

        Ftu = 282,

        Gsm = 283,

        Kgpm = 286,

        Klb = 287, // KIP = 1,000 POUND FORCE 

        Kl = 289,

        Mg_292 = 292,

        Miles = 294,
        
        Ntu_298 = 298,

        Megabytes = 301,

        Cmd = 302, // CUBIC METER PER DAY

        InPa = 303,

        Kclkg = 304,

        Hrmn = 305,

        Secondshour = 306,

        LbcuFt = 308, // POUND PER CUBIC FOOT

        ChangePerMinute = 309,

        Digits = 310,

        Attempts = 311,

        Entities = 312,

        Kilobytes = 313,

        FailuresPerDay = 314,

        Dekatherm = 316,

        Nm3 = 317,

        Ccf = 318,

        Mlb = 319,

        Tonne = 320,

        Gw = 321,

        Gwh = 322,

        Cal = 323,

        Sdeg = 324,

        KwdegC = 325,

        TondegF = 326,

        Percentmin = 327,
        
        Mindeg = 328,

        Psig = 329,

        Psid = 330,

        Kpag = 331,

        Kpad = 332,

        Mils = 333,

        Kwton = 334,

        Cop = 335,

        Kwc = 336,

        DegFs = 337,

        DegCs = 338,

        Hzs = 339,

        Usec = 340,

        Mbtuh = 341,

        CoolingTowerTons = 342, // 15,000 Btu/h

        Kwmbtuh = 343,

        DegR = 344,

        PerMbtu = 345,

        PerKwh = 346,

        PerMwh = 347,

        PerTonh = 348,

        PerBtu = 349,

        PerJ = 350,

        PerKj = 351,

        PerMbtuh = 352,

        PerKw = 353,

        PerTon = 354,

        PerHp = 355,

        PerCuMeter = 356,

        PerCuFt = 357,

        PerGal = 358,

        DeltaDegC = 359,

        PerDeltaDegC = 360,

        PerDeltaDegF = 361,

        MoniesPerMbtu = 362,

        MoniesPerKwh = 363,

        MoniesPerMwh = 364,

        MoniesPerTonh = 365,

        MoniesPerBtu = 366,

        MoniesPerJ = 367,

        MoniesPerKj = 368,

        MoniesPerCuMeter = 369,

        MoniesPerCuFt = 370,

        MoniesPerGal = 371,

        MoniesPerHour = 372,

        MoniesPerMin = 373,

        MoniesPerSec = 374,

        Moniesmbtuh = 375,

        MoniesPerKw = 376,

        MoniesPerTon = 377,

        MoniesPerHp = 378,

        TonnesPerMbtu = 379,

        TonnesPerKwh = 380,

        TonnesPerMwh = 381,

        TonnesPerTonh = 382,

        TonnesPerBtu = 383,

        TonnesPerJ = 384,

        TonnesPerKj = 385,

        TonnesPerCuMeter = 386,

        TonnesPerCuFt = 387,

        TonnesPerGal = 388,

        TonnesPerHour = 389,

        TonnesPerMin = 390,

        TonnesPerSec = 391,

        Moniesgalh = 392,

        MoniescuMeterh = 393,

        KwPerHour = 394,

        KwPerMin = 395,

        KwPerSec = 396,

        Nau = 397,

        KjcuMeterDeltaDegC = 398,

        CuMeterhourKw = 399,

        DegCkw = 400,

        KwdeltaDegC = 401,

        DeltaDegCkw = 402,

        CuMeterhourDegK = 403,

        KwdegK = 404,

        DegKkw = 405,

        KwcuMeter = 406,

        KjcuMeterh = 407,

        CuMeterhourKj = 408,

        CuMeterkw = 409,

        Klbh = 410,

        Mcfhr = 411,

        Ccfhr = 412,

        Klbhton = 413,

        Kwkw_414 = 414,

        KwhdeltaDegC = 415,

        DegKkwh = 416,

        KwhourDegK = 417,

        DegKHourkw = 418,

        Lbhton = 419,

        Lbhkw = 420,

        BtuPerKwh = 421,

        JPerKwh = 422,

        DeltaDegCSec = 423,

        JdeltaDegCSqMeter = 424,

        DeltaDegCSqMeterw = 425,

        PerSqMeter = 426,

        Mcf = 427, // THOUSAND CUBIC FEET

        MoniesdeltaDegC = 428,

        MoniesdeltaDegF = 429,

        MoniesKg = 430,

        SqKgsqS = 431, // SQUARE KILOGRAM PER SQUARE SECOND

        MoniesSkg = 432,

        KgsDegK = 433,

        Monieskg = 434,

        Monieslbm = 435,

        Moniesklbm = 436,

        MoniesHourlbm = 437,

        MoniesHourklbm = 438,

        BitsPerSec = 439,

        MessagesPerMin = 440,

        /// <summary>
        /// This is the last code of the first range. Codes 442 to 511 have no member, and the next
        /// range starts at 512.
        /// </summary>
        InTheLastHour = 441,
        
        /// <summary>
        /// This range runs from 512 to 545 with no gaps.
        /// </summary>
        Mmh2o = 512,

        Mmaq = 513,

        Kgcm2 = 514,

        Mh2o = 515,

        Mpa = 516,

        Gpa = 517, // GIGAPASCAL

        Gj = 518,

        Kcalkg = 519,

        Dbieiej = 520,

        Dp = 521,

        DegCDbieiej = 522,

        Wb_523 = 523,

        Time = 524,

        Galieiej = 525,

        Klx = 526,

        Klieiej = 527,

        Cf = 528,

        Ka = 529,

        Muscm = 530,

        Mjh = 531,

        Gjh = 532,

        Mcalh = 533,

        Gcalh = 534,

        Jh_535 = 535,

        Kcal = 536,

        Mcal = 537,

        Gcal = 538,

        Phieiej = 539,

        Kcalh = 540,

        Kjh = 541,

        Kvarh_542 = 542,

        Nm3h = 543,

        Klh = 544,

        Mv_545 = 545,

        /// <summary>
        /// This block runs from 40000 to 40015 with no gaps.
        /// </summary>
        __40000 = 40000,

        __40001 = 40001,

        __40002 = 40002,

        __40003 = 40003,

        Jday = 40004,

        Kwm2 = 40005,

        Unit = 40006,

        Mgl_40007 = 40007,

        Kgcm = 40008,

        Mmh = 40009,

        DegN = 40010,

        Kwkw_40011 = 40011,

        Kgco2 = 40012,

        Tco2 = 40013,

        Pf_40014 = 40014,

        Gm3 = 40015,

        /// <summary>
        /// The last block starts at 47808 and skips 47813, so the highest code in the enum is 47815
        /// (Mremh).
        /// </summary>
        StdCuFtd = 47808, // STANDARD CUBIC FEET PER DAY

        MstdCuFtd = 47809, // THOUSAND STANDARD CUBIC FEET PER DAY

        KcuFtd = 47810, // THOUSAND CUBIC FEET PER DAY

        KstdCuFtd = 47811, // THOUSAND STANDARD CUBIC FEET PER DAY

        Lbmd = 47812, // POUNDS PER DAY

        Mrem = 47814,

        Mremh = 47815, // MILLIREM PER HOUR
    }
}
