/*
 * Asks the user, through a modal WPF dialog, whether to send an error report. Factory.ShowPrompt
 * runs the dialog on the calling thread when that thread is an STA thread with a dispatcher.
 * Otherwise it starts an STA thread that runs its own dispatcher loop, and it blocks on that
 * thread until the user answers. The Send button writes the comment into the report, and the email
 * address too when its box is ticked, before the dialog closes.
 */
using System;
using System.Threading;
using System.Windows;
using crashreporting.jetbrains.annotations;
using crashreporting.utils;
using System.Windows.Threading;

namespace crashreporting.prompts
{
	public partial class WpfReportingPolicyPrompt : Dialog
	{
		public class Factory : IReportingPolicyPrompt
		{
			public bool CanShowPrompt(bool isUncaughtException)
			{
				return true;
			}

			public void ShowPrompt(ErrorReport report, string errorDesc, bool onRestart, PromptResultDelegate onResult)
			{
				// Following SingleThreadSynchronizationContext
				if(Thread.CurrentThread.GetApartmentState() == ApartmentState.STA && Dispatcher.FromThread(Thread.CurrentThread) != null)
				{
					bool sendReport = Show(report, errorDesc, onRestart, null, true);
					onResult(sendReport);
					return;
				}

				// new thread for the dialogs dispatcher
				Thread dialogThread = new Thread(() => {
					Dispatcher.CurrentDispatcher.BeginInvoke(new Action(() => {
						bool sendReport = Show(report, errorDesc, onRestart, null, true);
						onResult(sendReport);
						// Exiting the dispatcher frames lets Dispatcher.Run return, which ends the
						// thread so that Join releases the caller.
						Dispatcher.ExitAllFrames();
					}));
					Dispatcher.Run();
				})
				{
					Name = "WPF Error Report Prompt Thread"
				};
				// WPF windows must be created on an STA thread.
				dialogThread.SetApartmentState(ApartmentState.STA);
				dialogThread.Start();
				dialogThread.Join();
			}
		}

		private readonly ErrorReport m_report;

		public WpfReportingPolicyPrompt(ErrorReport report, string errorDesc)
		{
			InitializeComponent();

			m_descTextBlock.Text = errorDesc;
			// Shows only the last error message, so an empty array would throw here.
			m_messageTextBlock.Text = report.ErrorMessages[report.ErrorMessages.Length - 1];
			m_emailCheckBox.Checked += delegate {
				m_emailTextBox.IsEnabled = true;
			};
			m_emailCheckBox.Unchecked += delegate {
				m_emailTextBox.IsEnabled = false;
			};
			m_report = report;
		}

		[PublicAPI]
		public static bool Show(ErrorReport report, string errorDesc = null, bool onRestart = false, Window owner = null, bool topMost = true)
		{
			if(string.IsNullOrEmpty(errorDesc))
			{
				// With onRestart true, this yields "<app name> has encountered an error the last
				// time you used it."
				errorDesc = CrashReporter.AppName + " has encountered an error";
				if(onRestart)
				{
					errorDesc += " the last time you used it.";
				}
				else
				{
					errorDesc += ".";
				}
			}

			WpfReportingPolicyPrompt prompt = new WpfReportingPolicyPrompt(report, errorDesc){
				Owner = owner,
				Topmost = topMost
			};
			// A null dialog result counts as not sending.
			return prompt.ShowDialog() ?? false;
		}

		private void OnDetailsButton(object sender, RoutedEventArgs e)
		{
			ReportDetailsDialog details = new ReportDetailsDialog(this, m_report);
			details.ShowDialog();
		}

		private void OnDontSendButton(object sender, RoutedEventArgs e)
		{
			DialogResult = false;
			Close();
		}

		private void OnSendButton(object sender, RoutedEventArgs e)
		{
			// save off user input
			DialogResult = true;

			m_report.Comment = m_commentTextBox.Text;
			// Comparing with true treats a null IsChecked as unchecked.
			if(m_emailCheckBox.IsChecked == true)
			{
				m_report.EmailAddress = m_emailTextBox.Text;
			}

			Close();
		}
	}
}
