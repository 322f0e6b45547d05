/*
 * Describes a system type by id and name, together with its device types and system
 * configurations. Both lists are copied when it is built and are only handed out through Wrap.
 */
using System.Collections.Generic;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
	public class SystemType
	{
		public ushort Id { get; }
		public string Name { get; }
		private readonly List<Constants.ToolDeviceTypeSet> deviceTypes;
		public IEnumerable<Constants.ToolDeviceTypeSet> DeviceTypes => deviceTypes.Wrap();
		private readonly List<SystemConfiguration> systemConfigurations;
		public IEnumerable<SystemConfiguration> SystemConfigurations => systemConfigurations.Wrap();

		internal SystemType(ushort id, string name, List<Constants.ToolDeviceTypeSet> deviceTypes, List<SystemConfiguration> systemConfigurations)
		{
			Id = id;
			Name = name;
			// Copies both lists, so any later change to the caller's lists does not reach this
			// object.
			this.deviceTypes = new List<Constants.ToolDeviceTypeSet>(deviceTypes);
			this.systemConfigurations = new List<SystemConfiguration>(systemConfigurations);
		}

		public override string ToString()
		{
			return $"{Name} ({Id})";
		}
	}
}
