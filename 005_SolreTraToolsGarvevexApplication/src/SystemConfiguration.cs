/*
 * Holds a system configuration's id and name, shown by ToString as name then id.
 */
namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
	public class SystemConfiguration
	{
		public ushort Id { get; }
		public string Name { get; }

		internal SystemConfiguration(ushort id, string name)
		{
			Id = id; Name = name;
		}

		public override string ToString()
		{
			return $"{Name} ({Id})";
		}
	}
}
