/*
 * Read-only bundle metadata (name, version, packages, installed size), plus a source of launch
 * conditions chosen per launch action.
 */
using System;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

namespace JALBERIO.Setup.Stick
{
    public interface IBundle
    {
        string Name { get; }
        Version Version { get; }
        Package[] Packages { get; }
        long TotalInstalledSize { get; }
    }

    public interface IConditionContainer
    {
        LaunchCondition[] GetLaunchConditions(LaunchAction action);
    }
}
