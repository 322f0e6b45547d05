/*
 * Picks and builds the strategy for a sequence and client type. A fixed table maps each (sequence,
 * client) pair to a concrete strategy type. GetStrategyFor looks up the exact pair, falls back to
 * the Full client of the same sequence, and throws if neither pair exists. The chosen type must
 * have exactly one public constructor. Each of that constructor's parameters is filled by
 * GetParameter according to the parameter's name. Renaming a constructor parameter in any strategy
 * therefore changes what that strategy receives.
 */
using System;
using System.Reflection;
using System.Windows.Controls;
using System.Collections.Generic;
using System.Windows;
using JALBERIO.Setup.Stick.Logging;
using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.Strategies;
using JALBERIO.Setup.Stick.UI;
using JALBERIO.Setup.Stick.UI.Views;
using JALBERIO.Setup.Stick.SQL;
using System.Linq.Expressions;
using JALBERIO.Setup.Stick.Navigation;
using JALBERIO.Setup.Stick.IIS;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using System.Linq;

namespace JALBERIO.Setup.DynamiteBA {
    public class StrategyFactory : IStrategyFactory {
		#region Private Field

        private Customizations customizations;
        private IConditionContainer conditionContainer;
        private readonly IEngine engine;
        private ILog bundleLog;
        /// <summary>
        /// Help has only a Full entry, and Downgrade has no Passive entry. So (Downgrade, Passive)
        /// resolves through the fallback to Downgrade.Full, and (Help, Silent) resolves to
        /// Help.Full.
        /// </summary>
        private readonly IDictionary<Tuple<SequenceType, ClientType>, Type> strategies = new Dictionary<Tuple<SequenceType, ClientType>, Type> {
            { Tuple.Create<SequenceType, ClientType>(SequenceType.Help, ClientType.Full), typeof(JALBERIO.Setup.DynamiteBA.Sequence.Help.Full.HelpStrategy) },
            { Tuple.Create<SequenceType, ClientType>(SequenceType.Standard, ClientType.Full), typeof(JALBERIO.Setup.DynamiteBA.Sequence.Standard.Full.StandardStrategy) },
            { Tuple.Create(SequenceType.Standard, ClientType.Passive), typeof(JALBERIO.Setup.DynamiteBA.Sequence.Standard.Passive.StandardStrategy) },
            { Tuple.Create(SequenceType.Standard, ClientType.Silent), typeof(JALBERIO.Setup.DynamiteBA.Sequence.Standard.Silent.StandardStrategy) },
			{ Tuple.Create<SequenceType, ClientType>(SequenceType.Present, ClientType.Full), typeof(JALBERIO.Setup.DynamiteBA.Sequence.Present.Full.PresentStrategy) },
            { Tuple.Create(SequenceType.Present, ClientType.Passive), typeof(JALBERIO.Setup.DynamiteBA.Sequence.Present.Passive.PresentStrategy) },
            { Tuple.Create(SequenceType.Present, ClientType.Silent), typeof(JALBERIO.Setup.DynamiteBA.Sequence.Present.Silent.PresentStrategy) },
			{ Tuple.Create<SequenceType, ClientType>(SequenceType.Resume, ClientType.Full), typeof(JALBERIO.Setup.DynamiteBA.Sequence.Resume.Full.ResumeStrategy) },
            { Tuple.Create(SequenceType.Resume, ClientType.Passive), typeof(JALBERIO.Setup.DynamiteBA.Sequence.Resume.Passive.ResumeStrategy) },
            { Tuple.Create(SequenceType.Resume, ClientType.Silent), typeof(JALBERIO.Setup.DynamiteBA.Sequence.Resume.Silent.ResumeStrategy) },
			{ Tuple.Create<SequenceType, ClientType>(SequenceType.Upgrade, ClientType.Full), typeof(JALBERIO.Setup.DynamiteBA.Sequence.Upgrade.Full.UpgradeStrategy) },
            { Tuple.Create(SequenceType.Upgrade, ClientType.Passive), typeof(JALBERIO.Setup.DynamiteBA.Sequence.Upgrade.Passive.UpgradeStrategy) },
            { Tuple.Create(SequenceType.Upgrade, ClientType.Silent), typeof(JALBERIO.Setup.DynamiteBA.Sequence.Upgrade.Silent.UpgradeStrategy) },
			{ Tuple.Create<SequenceType, ClientType>(SequenceType.Downgrade, ClientType.Full), typeof(JALBERIO.Setup.DynamiteBA.Sequence.Downgrade.Full.DowngradeStrategy) },
            { Tuple.Create(SequenceType.Downgrade, ClientType.Silent), typeof(JALBERIO.Setup.DynamiteBA.Sequence.Downgrade.Silent.DowngradeStrategy) }
        };

        #endregion

	/// <summary>
	/// Keeps the shared objects that GetParameter hands to every strategy it builds.
	/// </summary>
	public StrategyFactory (IEngine engine, ILog bundleLog,
                                Customizations customizations, IConditionContainer conditionContainer) {
            this.engine = engine;
            this.bundleLog = bundleLog;
            this.customizations = customizations;
            this.conditionContainer = conditionContainer;
        }

		#region Methods

        public IStrategy GetStrategyFor(SequenceType sequence, ClientType clientType) {
            Type strategyType;        
            if (strategies.TryGetValue(Tuple.Create(sequence, clientType), out strategyType)) {
                bundleLog.LogProperty<Type, string>(strategyType, x => x.FullName);
                // GetConstructors returns public instance constructors. Single throws
                // InvalidOperationException when there are none or more than one. The arguments
                // are built in the constructor's parameter order.
                return Activator.CreateInstance(strategyType, strategyType.GetConstructors().Single()
                                                                    .GetParameters()
                                                                    .Select(x => GetParameter(x))
                                                                    .ToArray()) as IStrategy;
            }
            else if (strategies.TryGetValue(Tuple.Create(sequence, ClientType.Full), out strategyType)) {
                bundleLog.LogProperty<Type, string>(strategyType, x => x.FullName);
                return Activator.CreateInstance(strategyType, strategyType.GetConstructors().Single()
                                                                    .GetParameters()
                                                                    .Select(x => GetParameter(x))
                                                                    .ToArray()) as IStrategy;
            }

            // Reached only when the table has neither the requested pair nor the (sequence, Full)
            // pair.
            throw new Exception("Could not find backup strategy for " + sequence + " " + clientType);
        }

        /// <summary>
        /// Matches on the exact, case-sensitive parameter name, never on the parameter type.
        /// </summary>
        internal object GetParameter(ParameterInfo info) {
            switch (info.Name) {
                case "engine":
                    return engine;
                case "viewContainer":
                    // Each call builds a new container titled with the bundle name plus " Setup".
                    return new ViewContainer(engine.Bundle.Name + " Setup", engine);
                case "exceptionView":
                    return new ExceptionView(bundleLog);
                case "passiveExceptionView":
                    return new PassiveViewExit(bundleLog);
                case "progressView":
                    return new ProgressView(engine.Bundle.Name);
                case "passiveProgressView":
                    return new PassiveProgressView();
                case "sqlInstances":
                    // Scans for local SQL Server instances at the moment the strategy is built,
                    // and passes the result as a List.
                    return new SqlServerDetector(bundleLog).DetermineLocalSqlServerInstances().ToList();
                case "bundleLog":
                    return bundleLog;
                case "customizations":
                    return customizations;
                case "conn":
                    return new SqlServerConnector(bundleLog);
                case "sites":
                    return new IisSiteDetector(bundleLog);
                case "environment":
                    return new CurrentEnvironment(bundleLog, engine);
                case "commandAction":
                    // Passes the launch action from the bootstrapper command line. The upgrade
                    // strategies compare it with Install.
                    return engine.BootstrapperApplication.Command.Action;
                case "conditionContainer":
                    return conditionContainer;
                default:
                    // An unknown name is logged, and null is passed as that constructor argument.
                    bundleLog.LogMessage("ERROR - StrategyFactory could not find object " + info.Name);
                    return null;
            }
		}
		#endregion
    }
}
