/*
 * Creates the setup strategy object for a sequence and client type. A fixed table maps each pair
 * to a strategy class. GetStrategyFor looks the pair up, falls back to the Full client type, and
 * builds the class by reflection. GetParameter supplies each constructor argument from the
 * parameter's name, so a strategy declares what it needs only through its parameter names.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.IIS;
using JALBERIO.Setup.Stick.SQL;
using JALBERIO.Setup.Stick.Strategies;
using JALBERIO.Setup.Stick.UI;
using JALBERIO.Setup.Stick.UI.Views;
using JALBERIO.Setup.DynamiteBA.Sequence.Help.Full;

namespace JALBERIO.Setup.DynamiteBA
{
    public class StrategyFactory : IStrategyFactory
    {
        private Customizations customizations;
        private IConditionContainer conditionContainer;

        /// <summary>
        /// Help has only a Full entry and Downgrade has no Passive entry. Through the fallback,
        /// Help with Silent therefore yields HelpStrategy, and Downgrade with Passive yields the
        /// Full downgrade strategy. Tuple keys compare by value, so a fresh Tuple.Create finds the
        /// stored entry.
        /// </summary>
        private readonly IDictionary<Tuple<SequenceType, ClientType>, Type> strategies = new Dictionary<Tuple<SequenceType, ClientType>, Type>
        {
            { Tuple.Create(SequenceType.Help, ClientType.Full), typeof(HelpStrategy) },

            { Tuple.Create(SequenceType.Standard, ClientType.Full), typeof(JALBERIO.Setup.DynamiteBA.Sequence.Standard.Full.StandardStrategy) },
            { Tuple.Create(SequenceType.Standard, ClientType.Passive), typeof(JALBERIO.Setup.DynamiteBA.Sequence.Standard.Passive.StandardStrategy) },
            { Tuple.Create(SequenceType.Standard, ClientType.Silent), typeof(JALBERIO.Setup.DynamiteBA.Sequence.Standard.Silent.StandardStrategy) },

            { Tuple.Create(SequenceType.Present, ClientType.Full), typeof(JALBERIO.Setup.DynamiteBA.Sequence.Present.Full.PresentStrategy) },
            { Tuple.Create(SequenceType.Present, ClientType.Passive), typeof(JALBERIO.Setup.DynamiteBA.Sequence.Present.Passive.PresentStrategy) },
            { Tuple.Create(SequenceType.Present, ClientType.Silent), typeof(JALBERIO.Setup.DynamiteBA.Sequence.Present.Silent.PresentStrategy) },

            { Tuple.Create(SequenceType.Resume, ClientType.Full), typeof(JALBERIO.Setup.DynamiteBA.Sequence.Resume.Full.ResumeStrategy) },
            { Tuple.Create(SequenceType.Resume, ClientType.Passive), typeof(JALBERIO.Setup.DynamiteBA.Sequence.Resume.Passive.ResumeStrategy) },
            { Tuple.Create(SequenceType.Resume, ClientType.Silent), typeof(JALBERIO.Setup.DynamiteBA.Sequence.Resume.Silent.ResumeStrategy) },

            { Tuple.Create(SequenceType.Upgrade, ClientType.Full), typeof(JALBERIO.Setup.DynamiteBA.Sequence.Upgrade.Full.UpgradeStrategy) },
            { Tuple.Create(SequenceType.Upgrade, ClientType.Passive), typeof(JALBERIO.Setup.DynamiteBA.Sequence.Upgrade.Passive.UpgradeStrategy) },
            { Tuple.Create(SequenceType.Upgrade, ClientType.Silent), typeof(JALBERIO.Setup.DynamiteBA.Sequence.Upgrade.Silent.UpgradeStrategy) },

            { Tuple.Create(SequenceType.Downgrade, ClientType.Full), typeof(JALBERIO.Setup.DynamiteBA.Sequence.Downgrade.Full.DowngradeStrategy) },
            { Tuple.Create(SequenceType.Downgrade, ClientType.Silent), typeof(JALBERIO.Setup.DynamiteBA.Sequence.Downgrade.Silent.DowngradeStrategy) }
        };

        public StrategyFactory(IEngine engine, ILog bundleLog, Customizations customizations, IConditionContainer conditionContainer)
        {
            this.engine = engine;
            this.bundleLog = bundleLog;
            this.customizations = customizations;
            this.conditionContainer = conditionContainer;
        }

        private readonly IEngine engine;
        private ILog bundleLog;

        /// <summary>
        /// Creates a new instance on every call; nothing is cached.
        /// </summary>
        public IStrategy GetStrategyFor(SequenceType sequence, ClientType clientType)
        {
            Type type;

            if (strategies.TryGetValue(Tuple.Create(sequence, clientType), out type))
            {
                bundleLog.LogProperty(type, x => x.FullName);

                // GetConstructors returns only public constructors, and Single throws unless there
                // is exactly one. Its parameters are resolved in declaration order and passed to
                // Activator.CreateInstance.
                return (IStrategy)Activator.CreateInstance(type, type.GetConstructors().Single().GetParameters().Select(GetParameter).ToArray());
            }

            // Fallback to the Full variant of the same sequence.
            if (strategies.TryGetValue(Tuple.Create(sequence, ClientType.Full), out type))
            {
                bundleLog.LogProperty(type, x => x.FullName);

                return (IStrategy)Activator.CreateInstance(type, type.GetConstructors().Single().GetParameters().Select(GetParameter).ToArray());
            }

            // Reached only for a sequence that has no Full entry.
            throw new Exception($"Could not find backup strategy for {sequence} {clientType}");
        }

        /// <summary>
        /// Parameters are matched by exact, case-sensitive name, so renaming a strategy's
        /// constructor parameter changes what it receives; an unknown name is logged and gets null.
        /// </summary>
        internal Object GetParameter(ParameterInfo info)
        {
            switch (info.Name)
            {
                case "engine":
                    return engine;
                case "viewContainer":
                    // The views are built in lambdas: their classes need WPF to load, which Mono
                    // lacks, and this method must still compile there for the silent strategies.
                    // A new view container or view is created for each request, so each strategy
                    // gets its own instance.
                    return new Func<object>(() => new ViewContainer(engine.Bundle.Name + " Setup", engine))();
                case "exceptionView":
                    return new Func<object>(() => new ExceptionView(bundleLog))();
                case "passiveExceptionView":
                    return new Func<object>(() => new PassiveViewExit(bundleLog))();
                case "progressView":
                    return new Func<object>(() => new ProgressView(engine.Status))();
                case "passiveProgressView":
                    // Hide percent because the current logic only get the engine.Status from the CurrentDeployment, not CDIs.
                    // and it causes the progress bar to bounce between 0% and 100%
                    return new Func<object>(() => new PassiveProgressView())();
                case "sqlInstances":
                    // SQL Server detection runs again each time a strategy asks for this
                    // parameter.
                    return new SqlServerDetector(bundleLog).DetermineLocalSqlServerInstances().ToList();
                case "bundleLog":
                    return bundleLog;
                case "customizations":
                    return customizations;
                // The connector, site detector and environment are created anew for each request.
                case "conn":
                    return new SqlServerConnector(bundleLog);
                case "sites":
                    return new IisSiteDetector(bundleLog);
                case "environment":
                    return new CurrentEnvironment(bundleLog, engine);
                case "commandAction":
                    // The launch action comes straight from the bootstrapper command, independent
                    // of the sequence passed to GetStrategyFor.
                    return engine.BootstrapperApplication.Command.Action;
                case "conditionContainer":
                    return conditionContainer;
                default:
                    {
                        bundleLog.LogMessage("ERROR - StrategyFactory could not find object " + info.Name);
                        return null;
                    }
            }
        }
    }
}
