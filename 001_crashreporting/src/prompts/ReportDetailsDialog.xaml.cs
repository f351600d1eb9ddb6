/*
 * A modal window that shows a report's text and its ID, with buttons to close it or to copy that
 * text to the clipboard.
 */
using System.Windows;
using crashreporting;
using crashreporting.utils;

namespace crashreporting.prompts
{
	public partial class ReportDetailsDialog : Dialog
	{
		public ReportDetailsDialog(Window owner, ErrorReport report)
		{
			Owner = owner;
			InitializeComponent();

			m_contentTextBlock.Text = report.ReportText + "\n\n" + "Report ID: " + report.ReportId;
		}

		private void OnCloseButton(object sender, RoutedEventArgs e)
		{
			Close();
		}

		private void OnCopyButton(object sender, RoutedEventArgs e)
		{
			// Passing true keeps the copied text on the clipboard after the application exits.
			Clipboard.SetDataObject(m_contentTextBlock.Text, true);
			MessageBox.Show("Report has copied to the clipboard.", "Copy Error Report");
		}
	}
}
