/*
 * Lists Reporting Services instances registered on this machine. It tries the 64-bit registry view
 * first and falls back to the 32-bit view, which marks every result as 32-bit. Each instance gets
 * a default version of 0.0.
 */
using System;
using System.Collections.Generic;
using Microsoft.Win32;

namespace JALBERIO.Setup.Stick.SQL
{
    public class SsrsDetector
    {
        public IEnumerable<SqlServerInstance> DetermineLocalSsrsInstances()
        {
            string subfolder = @"SOFTWARE\Microsoft\Microsoft SQL Server\Instance Names\RS";
            string configurationYesValue = @"SOFTWARE\Microsoft\Microsoft SQL Server\{0}\Setup";

            List<SqlServerInstance> instances = new List<SqlServerInstance>();

            var masterKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64);
            var externalReportingInstance = masterKey.OpenSubKey(subfolder);
            var is64bit = true;

            if (externalReportingInstance == null)
            {
                is64bit = false;

                masterKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32);
                externalReportingInstance = masterKey.OpenSubKey(subfolder);
            }

            // If neither view has the Instance Names key, the returned list is empty.
            var instanceNames = externalReportingInstance?.GetValueNames();
            if(instanceNames != null)
            {
                foreach (var instanceName in instanceNames)
                {
                    var instanceIsConfigured = (masterKey.OpenSubKey(string.Format(configurationYesValue, instanceName)))?.GetValue("RSConfiguration")?.ToString();
                    // A missing Setup key or RSConfiguration value counts as configured. Only a
                    // present value other than "Configured" gives false.
                    var ssrsConfigured = instanceIsConfigured != null ? instanceIsConfigured == "Configured" : true;

                    instances.Add(new SqlServerInstance(instanceName, new System.Version(), is64bit, System.Environment.Is64BitOperatingSystem, false) { IsSsrsConfigured = ssrsConfigured});
                }
            }

            return instances;
        }
    }
}
