/*
 * Reads and writes licence records, the machine tag and licensing environments in the in-memory
 * XDocument of XmlDataAccess. Each writer that changes the document then saves the whole document
 * through SaveDataInEncryptedFormat to DbPath. Writers expect their container element (ftrlcs,
 * mtgs or lsenv) to exist already; if it is missing, First throws InvalidOperationException. The
 * readers only query xDocument and do not save.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;
using Evvedor.Service.Constants.Enum;
using Evvedor.Service.NextGen.Constants;
using Evvedor.Service.NextGen.Constants.Exceptions;
using Evvedor.Service.NextGen.LicenseStore.Implementation;

namespace Evvedor.Service.LicenseStore.Impl;

/// <summary>
/// The parts of the store that the licence service (012) writes: licence records ("ftrlc" under
/// "ftrlcs", read back by GetAllFeatureLicenses), the machine tag ("mtg" under "mtgs") and the
/// licensing environments ("env" under "lsenv").
/// </summary>
public partial class XmlDataAccess
{
    /// <summary>
    /// Appends one record per call and never replaces an existing one. Two calls for the same
    /// activation therefore leave two records, which DeactivateFeatureLicense later updates
    /// together.
    /// </summary>
    public void AddFeatureLicense(FeatureLicenses featureLicense)
    {
        Logger.MethodLog(logWriter, "XmlDataAccess.AddFeatureLicense");
        if (featureLicense == null)
        {
            throw new InvalidInputException("Invalid Input");
        }

        // Values are written with the invariant culture so the text reads back the same on any
        // machine. The status is stored as its number.
        xDocument.Descendants("ftrlcs").First().Add(new XElement("ftrlc",
            new XElement("ftrid", featureLicense.FeatureId),
            new XElement("bpnm", featureLicense.BaseProductName),
            new XElement("bpv", featureLicense.BaseProductVersion),
            new XElement("bpdnm", featureLicense.BaseProductDisplayName),
            new XElement("lc", featureLicense.License),
            new XElement("ad", featureLicense.ActivationId),
            new XElement("ats", featureLicense.ActivationSource),
            new XElement("lcs", (int)featureLicense.LicenseStatus),
            new XElement("aon", featureLicense.ActivatedOn.ToString(CultureInfo.InvariantCulture)),
            new XElement("eon", featureLicense.ExpiredOn.ToString(CultureInfo.InvariantCulture)),
            new XElement("don", featureLicense.DeactivatedOn.ToString(CultureInfo.InvariantCulture)),
            new XElement("aoms", featureLicense.AomsOrderNumber),
            new XElement("env", featureLicense.EnvironmentId),
            new XElement("lt", featureLicense.LicenseTime),
            new XElement("pkp", featureLicense.ProductKeyPartial),
            new XElement("rqstr", featureLicense.RequestorId),
            new XElement("sku", featureLicense.Sku),
            new XElement("lm", featureLicense.LicensingMethod)));
        // The save comes after the Add, so the written file already contains the new record.
        SaveDataInEncryptedFormat(xDocument, DbPath);
        Logger.MethodLog(logWriter, "XmlDataAccess.AddFeatureLicense", false);
    }

    /// <summary>Marks the records of an activation as uninstalled; false when none is stored.</summary>
    public bool DeactivateFeatureLicense(string activationId, double deactivatedOn)
    {
        // ToList takes a snapshot, so both Any calls below count the same matches. A record with
        // no ad element reads as null and so matches a null activationId.
        var records = xDocument.Descendants("ftrlcs").Descendants("ftrlc").Where(lc => (string)lc.Element("ad") == activationId).ToList();
        foreach (var record in records)
        {
            // Every matching record is updated, not just the first.
            record.SetElementValue("lcs", (int)LicenseStatus.Uninstalled);
            record.SetElementValue("don", deactivatedOn.ToString(CultureInfo.InvariantCulture));
        }
        // The file is written only when something changed. With no match, the document is left
        // untouched and false is returned.
        if (records.Any())
        {
            SaveDataInEncryptedFormat(xDocument, DbPath);
        }
        return records.Any();
    }

    /// <summary>The stored machine tag, or null when none was set.</summary>
    public GetMachineTagResponse GetMachineTag()
    {
        // Only the first mtg counts; SetMachineTag keeps at most one.
        var tag = xDocument.Descendants("mtgs").Descendants("mtg").FirstOrDefault();
        // A missing tg element gives a null tag, but a missing ts element makes the long cast
        // throw.
        return tag == null ? null : new GetMachineTagResponse
        {
            MachineTag = (string)tag.Element("tg"),
            UtcStamp = (long)tag.Element("ts")
        };
    }

    public void SetMachineTag(SetMachineTagRequest request, long utcStamp)
    {
        // Removing the old nodes before adding means the new tag replaces the previous one instead
        // of joining it.
        var tags = xDocument.Descendants("mtgs").First();
        tags.RemoveNodes();
        tags.Add(new XElement("mtg", new XElement("tg", request.MachineTag), new XElement("ts", utcStamp)));
        SaveDataInEncryptedFormat(xDocument, DbPath);
    }

    public List<ConnectionOptionData> GetConnectionOptions()
    {
        // Each env becomes one option. A missing cur or data element makes the bool cast or
        // FromBase64String throw.
        return xDocument.Descendants("lsenv").Descendants("env").Select(env => new ConnectionOptionData
        {
            Guid = (string)env.Element("guid"),
            IsCurrent = (bool)env.Element("cur"),
            ConnectionData = Convert.FromBase64String((string)env.Element("data"))
        }).ToList();
    }

    /// <summary>Replaces the stored environments with the given ones.</summary>
    public void SaveConnectionOptions(IEnumerable<ConnectionOptionData> connectionOptions)
    {
        // Clearing first makes the stored list exactly the given options. An empty sequence leaves
        // no environments.
        var environments = xDocument.Descendants("lsenv").First();
        environments.RemoveNodes();
        foreach (var option in connectionOptions)
        {
            environments.Add(new XElement("env", new XElement("guid", option.Guid), new XElement("cur", option.IsCurrent),
                new XElement("data", Convert.ToBase64String(option.ConnectionData ?? Array.Empty<byte>()))));
        }
        SaveDataInEncryptedFormat(xDocument, DbPath);
    }
}
