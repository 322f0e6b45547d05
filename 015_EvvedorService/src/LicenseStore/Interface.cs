// Named by a using line in XmlDataAccess.cs; no type of it is used.
namespace Evvedor.Service.LicenseStore.Interface;
