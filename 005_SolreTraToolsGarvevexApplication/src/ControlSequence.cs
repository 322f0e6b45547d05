using System.Linq;
using System;
using SolreTra.Tools.Translations;
using SolreTra.Tools.Useful.Extensions.Exceptions;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Garvevex.Objects.PropertyHandlers;
using SolreTra.Tools.Garvevex.Objects;
using ExceptionHelpers = SolreTra.Tools.Garvevex.Applications.Controllers.Helpers;

namespace SolreTra.Tools.Garvevex.Applications.Controllers
{

	/// <summary>
	/// A class representing a control sequence
	/// </summary>
	public class ControlSequence : Diagram
	{
		#region Properties

		/// <summary>
		/// Gets or sets the language.
		/// </summary>
		/// <value>
		/// The language.
		/// </value>
		/// <exception cref="Exception"></exception>
		public Constants.InternationalizationLanguagesSet Language
		{
			get
			{
				// Language lives in the BackupModeBackupType attribute; if the attribute is
				// absent, English is reported.
				if (Object.Properties[Constants.AttributeSet.BackupModeBackupType] == null)
				{
					return Constants.InternationalizationLanguagesSet.EN;
				}
				return (Constants.InternationalizationLanguagesSet)Object.Properties[Constants.AttributeSet.BackupModeBackupType].AsEnum().Value.Member;
			}
			set
			{
				// The setter cannot create the attribute, so it throws rather than silently
				// ignoring the value.
				Object.Properties[Constants.AttributeSet.BackupModeBackupType].ThrowOnNull(() => new Exception("The Language property does not exist on this Control Sequence object."));
				Object.Properties[Constants.AttributeSet.BackupModeBackupType].AsEnum().Value = new Garvevex.Objects.Enum((ushort)value);
			}
		}

		/// <summary>
		/// Gets the system of units.
		/// </summary>
		/// <value>
		/// The system of units.
		/// </value>
		public Constants.UnitSetSet SystemOfUnits
		{
			get
			{
				return (Constants.UnitSetSet)Object.Properties[Constants.AttributeSet.UnitsDescription].AsEnum().Value.Member;
			}
		}

		/// <summary>
		/// Gets or sets the locale.
		/// </summary>
		/// <value>
		/// The locale.
		/// </value>
		public Constants.LocaleSet Locale
		{
			get
			{
				// Locale and Language share one stored value, converted between the two enum
				// types; changing one changes the other and the translations returned.
				return (Constants.LocaleSet)Language;
			}
			set
			{
				Language = (Constants.InternationalizationLanguagesSet)value;
			}
		}

		/// <summary>
		/// Gets the translations.
		/// </summary>
		/// <value>
		/// The translations.
		/// </value>
		public ITranslationSource Translations
		{
			get
			{
				return Object.Objects.Caf.GetTranslation(Locale);
			}
		}

		/// <summary>
		/// Gets the programmable system type name for this control sequence.
		/// </summary>
		/// <value>
		/// The system.
		/// </value>
		public string SystemType
		{
			get
			{
				var systemTypeId = Object.Properties[Constants.AttributeSet.ControllerTypes].AsUnsignedShort().Value;
				// Null when the stored system type id is not in the catalogue.
				return Object.Objects.Caf.SystemTypes.FirstOrDefault(s => s.Id == systemTypeId)?.Name;
			}
		}
		/// <summary>
		/// Gets the system configuration.
		/// </summary>
		/// <value>
		/// The system configuration.
		/// </value>
		public string SystemConfiguration
		{
			get
			{
				var systemTypeId = Object.Properties[Constants.AttributeSet.ControllerTypes].AsUnsignedShort().Value;
				// Configuration ids are looked up only within the system type, so the same id can
				// name different configurations under different types.
				var config = Object.Properties[Constants.AttributeSet.LogicControllerConfiguration].AsUnsignedShort().Value;
				var system = Object.Objects.Caf.SystemTypes.FirstOrDefault(s => s.Id == systemTypeId);
				if (system == null)
				{
					return null;
				}
				return system.SystemConfigurations.FirstOrDefault(c => c.Id == config)?.Name;
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether [points are fully mapped].
		/// </summary>
		/// <value>
		///   <c>true</c> if [points are fully mapped]; otherwise, <c>false</c>.
		/// </value>
		public bool PointsAreFullyMapped
		{
			get
			{
				return Object.Properties[Constants.AttributeSet.ControlProgramConnectionStatus].AsBoolean().Value;
			}
			internal set
			{
				Object.Properties[Constants.AttributeSet.ControlProgramConnectionStatus].AsBoolean().Value = value;
			}
		}

		#endregion

		#region Initialization

		internal ControlSequence(Object controlSequenceObject) : base(controlSequenceObject)
		{
		}

		#endregion

		#region Methods

		/// <summary>
		/// Updates the points are fully mapped based on corresponding point mapping status.
		/// </summary>
		public void UpdatePointsAreFullyMapped()
		{
			// Hardware points shared by several blocks are counted once. A hardware point whose
			// device model does not resolve to a hardware point port type throws
			// MissingDeviceModelsException naming its device model. The flag is true only if every
			// remaining point is mapped, and also when there are none.
			PointsAreFullyMapped = Blocks.ControlPoints
				.Select(cp => cp.HardwarePoint)
				.Append(Blocks.Sensors.Select(s => s.HardwarePoint))
				.Distinct()
				.Where(hp => ExceptionHelpers.ThrowOnFailure(() => hp.Device.Model.PortType == Constants.PortTypeSet.HardwarePoint, () => new MissingDeviceModelsException(new[] { hp.Device.DeviceModelIdentifier })))
				.All(hp => hp.IsMapped);
		}

		#endregion
	}
}
