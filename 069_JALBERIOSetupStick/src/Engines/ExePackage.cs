/*
 * Package for an Exe entry. It adds no members to Package; the subclass only marks which kind of
 * package it is.
 */
namespace JALBERIO.Setup.Stick.Engines
{
	public class ExePackage : Package
	{
		public ExePackage(string Id, string DisplayName, string Description, bool IsPermanent, long InstalledSize, string InstallCondition) 
            : base(Id, DisplayName, Description, IsPermanent, InstalledSize, InstallCondition)
		{
		}
	}
}
