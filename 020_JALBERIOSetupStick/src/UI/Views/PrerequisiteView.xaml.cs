/*
 * Shows warnings for prerequisites that apply and for services that must be stopped, then stops
 * those services and launches the setup action. ShouldShowPrerequisites has to run first: it
 * checks each condition, stores the running services in StillRunning, and fills the details
 * document only if something needs attention. Continue shows a spinner and then either stops the
 * services, with a retry notice if some are still running, or hands launchAction to the strategy.
 * StillRunning is state shared by the notice builders and the stop flow, and each stop attempt
 * replaces it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using JALBERIO.Setup.Stick.Properties;
using JALBERIO.Setup.Stick.PrerequisiteConditions;

namespace JALBERIO.Setup.Stick.UI.Views
{
    public partial class PrerequisiteView : UserControl, IView
    {
        /// <summary>
        /// Names of services still running; it starts empty, is filled by ShouldShowPrerequisites,
        /// and is replaced after each stop attempt.
        /// </summary>
        private IList<string> StillRunning { get; set; } = new List<string>();
        private readonly IStrategy strategy;
        private readonly IList<IPrerequisite> prerequisiteConditions;
        private readonly StopServiceManager stopServiceManager;
        private readonly LaunchAction launchAction;
        /// <summary>
        /// Public titles that callers can pass in; a null title falls back to InstallTitle.
        /// </summary>
        public static readonly string InstallTitle = Properties.Resources.InstallPrerequisites;
        public static readonly string UninstallTitle = Properties.Resources.UninstallPrerequisites;
        public static readonly string UpgradeTitle = Properties.Resources.UpgradePrerequisites;
        /// <summary>
        /// Number of stop attempts made so far; it is incremented before each attempt, passed to
        /// StopServices and never reset.
        /// </summary>
        private int stopAttemptCounter;

        public PrerequisiteView(IStrategy strategy, IList<IPrerequisite> prerequisiteConditions, StopServiceManager stopServiceManager, LaunchAction launchAction = LaunchAction.Install, string title = null)
        {
            InitializeComponent();
            this.strategy = strategy;
            this.prerequisiteConditions = prerequisiteConditions;
            this.stopServiceManager = stopServiceManager;
            this.launchAction = launchAction;

            if (title == null)
            {
                title = InstallTitle;
            }

            txtTitle.Content = title;
        }

        public bool ShouldShowPrerequisites()
        {
            bool hasApplicable = false;

            // RunCheck is called before IsApplicable, and every condition is checked even after
            // one is found to apply.
            foreach (var prerequisiteCondition in prerequisiteConditions)
            {
                prerequisiteCondition.RunCheck();
                if (prerequisiteCondition.IsApplicable())
                {
                    hasApplicable = true;
                }
            }

            StillRunning = stopServiceManager.RunningServices();
            
            // With nothing applicable and no running service, the method returns false without
            // touching the UI.
            if (!hasApplicable && !StillRunning.Any())
            {
                return false;
            }

            // Builds the document synchronously on the UI thread; if Dispatcher is null the
            // document is skipped but true is still returned.
            Dispatcher?.Invoke(new Action(() =>
            {
                FlowDocument document = new FlowDocument();

                foreach (var prerequisiteCondition in prerequisiteConditions)
                {
                    if (!prerequisiteCondition.IsApplicable())
                    {
                        continue;
                    }
                    if (prerequisiteCondition.ContainsHtml())
                    {
                        // Blocks converted from HTML are copied into a list before they are added
                        // to the document.
                        var blocks = new List<Block>(prerequisiteCondition.GetHtmlToXamlMessageBlocks());
                        foreach (var block in blocks)
                        {
                            document.Blocks.Add(block);
                        }
                    }
                    else
                    {
                        foreach (var block in prerequisiteCondition.GetMessageBlocks())
                        {
                            document.Blocks.Add(block);
                        }
                    }

                }

                // The stop-services notice is always added here, even when StillRunning is empty,
                // in which case it has no bullets.
                document.Blocks.Add(GetUserNotice());

                txtDetails.Document = document;
            }));
            return true;
        }

        public Block GetUserNotice()
        {
            Paragraph para = new Paragraph
            {
                Inlines =
                {
                    new Run(Properties.Resources.UserNoticeStopServices),
                    new Run("\n")
                }
            };
            // Each service name becomes a line "• name ", so two running services give two bullet
            // lines.
            para.Inlines.AddRange(StillRunning.Select(x => new Run("• " + x + " \n")).ToList());

            return para;
        }

        /// <summary>
        /// Replaces the details text with the stopping notice and hides Continue; Cancel stays
        /// hidden because the spinner is already showing.
        /// </summary>
        private void Notify_StoppingServices()
        {
            FlowDocument document = new FlowDocument();

            Paragraph para = new Paragraph();
            para.Inlines.Add(new Run(Properties.Resources.UserNoticeStoppingServices));
            para.Inlines.Add(new Run("\n"));
            para.Inlines.AddRange(StillRunning.Select(x => new Run("• " + x + " \n")).ToList());
            document.Blocks.Add(para);

            txtDetails.Document = document;
            PreReqContinueButton.Visibility = Visibility.Hidden;
        }

        /// <summary>
        /// Lists the services that are still running and restores the buttons, so the next Continue
        /// makes another, higher-numbered attempt.
        /// </summary>
        private void Notify_Retry()
        {
            FlowDocument document = new FlowDocument();

            Paragraph para = new Paragraph();
            para.Inlines.Add(new Run(Properties.Resources.UserNoticeStopRetry));
            para.Inlines.Add(new Run("\n"));
            para.Inlines.AddRange(StillRunning.Select(x => new Run("• " + x + " \n")).ToList());
            document.Blocks.Add(para);

            txtDetails.Document = document;
            // Runs at Send priority, so the buttons reappear before this method returns.
            Dispatcher.Invoke(Hide_Spinner, System.Windows.Threading.DispatcherPriority.Send);
        }

        private void Show_Spinner()
        {
            PreReqContinueButton.Visibility = Visibility.Hidden;
            PreReqCancelButton.Visibility = Visibility.Hidden;
            PreReqSpinnerButton.Visibility = Visibility.Visible;
        }

        private void Hide_Spinner()
        {
            PreReqContinueButton.Visibility = Visibility.Visible;
            PreReqCancelButton.Visibility = Visibility.Visible;
            PreReqSpinnerButton.Visibility = Visibility.Hidden;
        }


        /// <summary>
        /// The spinner is shown at Send priority, and the stop or launch work is invoked at
        /// ApplicationIdle, so pending layout and rendering of the spinner and notice run first.
        /// </summary>
        private void BtnContinue_Click(object sender, RoutedEventArgs e)
        {
            Dispatcher.Invoke(Show_Spinner, System.Windows.Threading.DispatcherPriority.Send);
            if (StillRunning.Any())
            {
                Dispatcher.Invoke(Notify_StoppingServices, System.Windows.Threading.DispatcherPriority.Send);
                Dispatcher.Invoke(StopServices, System.Windows.Threading.DispatcherPriority.ApplicationIdle);
            }
            else
            {
                Dispatcher.Invoke(CallAction, System.Windows.Threading.DispatcherPriority.ApplicationIdle);
            }
        }

        /// <summary>
        /// Routes to Notify_Retry while services remain and to CallAction once StillRunning is
        /// empty; an empty list on entry skips stopping altogether.
        /// </summary>
        private void StopServices()
        {
            stopAttemptCounter++;
            if (StillRunning.Any()) {
                StillRunning = stopServiceManager.StopServices(stopAttemptCounter);
                if (StillRunning.Any())
                {
                    Dispatcher.Invoke(Notify_Retry, System.Windows.Threading.DispatcherPriority.Send);
                }
                else
                {
                    Dispatcher.Invoke(CallAction, System.Windows.Threading.DispatcherPriority.ApplicationIdle);
                }
            } else
            {
                Dispatcher.Invoke(CallAction, System.Windows.Threading.DispatcherPriority.ApplicationIdle);
            }
        }

        /// <summary>
        /// The buttons stay in spinner state here; this view does not restore them after the action
        /// starts.
        /// </summary>
        private void CallAction()
        {
            strategy.Execute(launchAction);
        }

        /// <summary>
        /// Closes the hosting window; the null check covers a view that is not inside a window.
        /// </summary>
        private void BtnBack_Click(object sender, RoutedEventArgs e)
        {
            Window.GetWindow(this)?.Close();
        }
    }
}
