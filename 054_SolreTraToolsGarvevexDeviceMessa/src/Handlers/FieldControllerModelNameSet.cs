/*
 * Holds a fixed lookup table from numeric model identifiers to model-name strings. The table is
 * built once, when the static class is first used. Other code reads it only through the read-only
 * ModelNames property, so callers see a view rather than a dictionary they can add to.
 */
using System.Collections.Generic;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Handlers
{
	/// <summary>
	/// Declared static, so there are no instances. Every caller in the assembly shares the one
	/// table held in the private field.
	/// </summary>
	internal static class FieldControllerModelNameSet
	{
		/// <summary>
		/// Looking up an identifier that has no entry through the indexer throws
		/// KeyNotFoundException. Callers that may meet unknown models should use TryGetValue or
		/// ContainsKey. The keys are not contiguous, so a value inside the 1 to 233 range can still
		/// be missing; 7, 11 and 55 are examples.
		/// </summary>
		internal static IReadOnlyDictionary<uint, string> ModelNames => _ModelNames;

		/// <summary>
		/// The capacity of 221 matches the number of entries. Keys run from 1 to 233, but twelve
		/// values (7, 11, 12, 52 and 55 through 62) have no entry, so 233 minus 12 gives 221. If
		/// entries are added later, the dictionary simply grows past this capacity. The initializer
		/// uses indexer assignment ([key] = value), so a repeated key would silently replace the
		/// earlier name instead of throwing.
		/// </summary>
		private static Dictionary<uint /* Model[Instance] */,string /* Model Name */> _ModelNames = new Dictionary<uint, string>(221)
		{
			[1] = "MS-IOM1710-0", [2] = "MS-IOM2710-0", [3] = "MS-IOM3710-0", [4] = "MS-IOM4710-0", [5] = "MS-FEC1610-0", [6] = "MS-FEC2610-0", [8] = "MS-FEC3610-0", [9] = "MS-VMA1610-0",
			[10] = "MS-VMA1620-0", [13] = "MS-DIS1710-0", [14] = "MS-ZFR1810-0", [15] = "MS-ZFR1811-0", [16] = "MS-NCE25", [17] = "MS-FCP1610-0", [18] = "MS-FEC1611-0", [19] = "MS-FEC2611-0",
			[20] = "MS-IOM1711-0", [21] = "MS-IOM2711-0", [22] = "MS-IOM3711-0", [23] = "MS-IOM4711-0", [24] = "MS-IOM2721-0", [25] = "MS-IOM3721-0", [26] = "MS-IOM3731-0", [27] = "MS-IOM3741-0",
			[28] = "FX-PCX2721-0", [29] = "FX-PCX3721-0", [30] = "FX-PCX3731-0", [31] = "FX-PCX4741-0", [32] = "MS-VMA1615-0", [33] = "MS-VMA1630-0", [34] = "FX-PCV1615-0", [35] = "FX-PCV1630-0",
			[36] = "MS-FAC3611-0", [37] = "MS-FAC3711-0", [38] = "FX-PCA3611-0", [39] = "FX-PCA3711-0", [40] = "FX-PCG1611-0", [41] = "FX-PCG2611-0", [42] = "FX-PCV1610-0", [43] = "FX-PCV1620-0",
			[44] = "FX-PCX1711-0", [45] = "FX-PCX2711-0", [46] = "FX-PCX3711-0", [47] = "FX-PCX4711-0", [48] = "FX-DIS1710-0", [49] = "FX-ZFR1810-0", [50] = "FX-ZFR1811-0", [51] = "MS-FAC2612-0",
			[53] = "MS-FAC2611-0", [54] = "MS-FCP1612-0", [63] = "MS-VRF-IB", [64] = "MS-VRF-OB", [65] = "FX-BTCVT-0", [66] = "MS-BTCVT-0", [67] = "MS-ZFR1611-0", [68] = "MS-ZFR1612-0",
			[69] = "LC-RTU10xx-0", [70] = "LC-BYP100-0", [71] = "LC-PEC100-0", [72] = "LC-IOM100-0", [73] = "LC-ZEC100-0", [74] = "LC-VRT10xx-0", [75] = "LC-ZEC200-0", [76] = "FX-PCA2611-0",
			[77] = "FX-PCA2612-0", [78] = "MS-FCU1611-0", [79] = "MS-FCU1612-0", [80] = "MS-VAV1611-0", [81] = "MS-VMA1815-0", [82] = "MS-VMA1817-0", [83] = "MS-VMA1830-0", [84] = "MS-VMA1832-0",
			[85] = "MS-VMA1617-0", [86] = "MS-VMA1632-0", [87] = "FX-PCV1815-0", [88] = "FX-PCV1830-0", [89] = "SE-SPU1001-0", [90] = "SE-SPU1002-0", [91] = "SE-SPU1004-0", [92] = "SE-ECO1001-0",
			[93] = "SE-FDD1001-0", [94] = "SE-OEM1001-0", [95] = "FX-PCV1832-0", [96] = "FX-PCV1617-0", [97] = "FX-PCV1632-0", [98] = "MS-ZFR1810-1", [99] = "MS-ZFR1811-1", [100] = "MS-ZFR1820-0",
			[101] = "MS-ZFR1821-0", [102] = "FX-ZFR1810-1", [103] = "FX-ZFR1811-1", [104] = "FX-ZFR1820-0", [105] = "FX-ZFR1821-0", [106] = "SE-SCG1001-0", [107] = "MS-IOM3732-0", [108] = "SE-TEC3000-0",
			[109] = "SE-SCC1001-0", [110] = "MS-VMA1626-0", [111] = "MS-VMA1628-0", [112] = "MS-VMA1629-0", [113] = "MS-VMA1826-0", [114] = "FX-PCV1626-0", [115] = "FX-PCV1628-0", [116] = "FX-PCV1629-0",
			[117] = "FX-PCV1826-0", [118] = "LC-BYP200-0", [119] = "LC-ZEC300-0", [120] = "LC-ZEC400-0", [121] = "OEM-ECO1000-0", [122] = "MS-FEC2511-0", [123] = "SE-HLR1001-0", [124] = "SE-HLR1002-0",
			[125] = "PK-OEM1800-0", [126] = "PK-OEM3200-0", [127] = "MS-VMA1656-0", [128] = "FX-PCV1656-0", [129] = "FX-PCG2511-0", [130] = "LC-VZC100-0", [131] = "LC-ZEC310-0", [132] = "LC-ZEC410-0",
			[133] = "PK-IOM5711-0", [134] = "PK-IOM5721-0", [135] = "PK-IOM5731-0", [136] = "PK-IOM1711-0", [137] = "PK-IOM2711-0", [138] = "PK-IOM2721-0", [139] = "PK-IOM3721-0", [140] = "PK-IOM3731-0",
			[141] = "PK-IOM3711-0", [142] = "PK-IOM4711-0", [143] = "MS-FAC3613-0", [144] = "MS-FAC4911-0", [145] = "MS-IOM2723-0", [146] = "MS-IOM3723-0", [147] = "MS-IOM3733-0", [148] = "FX-PCA3613-0",
			[149] = "FX-PCA4911-0", [150] = "FX-PCX2723-0", [151] = "FX-PCX3723-0", [152] = "FX-PCX3733-0", [153] = "FX-PCV1930-0", [154] = "MS-VMA1930-0", [155] = "LC-VEC100-0", [156] = "T8800-TB20-0",
			[157] = "T8800-TF20-0", [158] = "T8800-TB21-0", [159] = "SE-AHU1001-0", [160] = "SE-CND1001-0", [161] = "SE-CTB1001-0", [162] = "SE-OPT1001-0", [163] = "SE-DIS1001-0", [164] = "SE-CPO1001-0",
			[165] = "MS-FAC2513-0", [166] = "FX-PCA2513-0", [167] = "LC-IOM200-0", [168] = "MS-VMA1631-0", [169] = "LC-ZEC510-0", [170] = "SE-ZEC500-0", [171] = "MV-ECO1011-0", [172] = "LC-TUC0312-0",
			[173] = "TE-74-0", [174] = "LC-ZFR1825-0", [175] = "LC-ATC1100-0", [176] = "LC-ATC1500-0", [177] = "LC-VAC1000-0", [178] = "LC-VAC3000-0", [179] = "M4-CVM03050-0", [180] = "F4-CVM03050-0",
			[181] = "M4-CGM09090-0", [182] = "F4-CGM09090-0", [183] = "SE-TEC3000-1", [184] = "C4-CVM03050-0", [185] = "C4-CGM09090-0", [186] = "M4-CVE03050-0", [187] = "F4-CVE03050-0", [188] = "C4-CVE03050-0",
			[189] = "M4-CGE09090-0", [190] = "F4-CGE09090-0", [191] = "C4-CGE09090-0", [192] = "SE-RTU1001-0", [193] = "MR5XX-0", [194] = "A52X-0", [195] = "DR5XX-0", [196] = "HS-OEM1800-0",
			[197] = "HS-OEM3200-0", [198] = "M4-SNC25150-0", [199] = "LC-ATC1510-0", [200] = "SE-ZEC512-0", [201] = "M4-SNC16120-0", [202] = "M4-CGM04060-0", [203] = "F4-CGM04060-0", [204] = "C4-CGM04060-0",
			[205] = "M4-XPM04060-0", [206] = "F4-XPM04060-0", [207] = "C4-XPM04060-0", [208] = "M4-XPM09090-0", [209] = "F4-XPM09090-0", [210] = "C4-XPM09090-0", [211] = "M4-CGE04060-0", [212] = "F4-CGE04060-0",
			[213] = "C4-CGE04060-0", [214] = "F4-SNC25151-0", [215] = "F4-SNC16121-0", [216] = "JC-VAV1507-0", [217] = "M4-XPM18000-0", [218] = "F4-XPM18000-0", [219] = "C4-XPM18000-0", [220] = "M4-SNC25151-0",
			[221] = "M4-SNC16121-0", [222] = "JC-WRG1830-0", [223] = "M4-DLK0350-0", [224] = "F4-DLK0350-0", [225] = "SE-CUA1001-0", [226] = "M4-CCM09090-0", [227] = "F4-CCM09090-0", [228] = "MS-VMA1717-0",
			[229] = "MS-VMA1732-0", [230] = "JC-VAV1717-0", [231] = "JC-VAV1732-0", [232] = "JC-TMR2400-0", [233] = "SE-CEG1001-0"
		};
	}
}
