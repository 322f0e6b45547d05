// Named by a using line in 015's XmlDataAccess.cs; no type of it is used.
namespace Evvedor.Service.Constants.CustomAttributes;
