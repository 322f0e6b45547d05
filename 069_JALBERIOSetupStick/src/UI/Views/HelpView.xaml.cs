/*
 * Fills a rich text document from a HelpModel by appending the header text to the first paragraph
 * and adding one two-column row per TableContent pair to the first table's first row group. The
 * view only displays; IsValid and SetValidationMessage throw, so callers must not treat it as a
 * validated step.
 */
using JALBERIO.Setup.Stick.Models;
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;

namespace JALBERIO.Setup.Stick.UI.Views
{
	public partial class HelpView : UserControl, IViewWithModel<HelpModel>
	{
		public HelpModel Model { get; private set; }

		public HelpView(HelpModel Model)
		{
			InitializeComponent();

			this.Model = Model;

			var document = txtDetails.Document;

			// Requires the document to hold at least one paragraph and one table with a row group.
			var header = document.Blocks.OfType<Paragraph>().First();
			header.Inlines.Add(new Run(Model.HeaderText));

			var table = document.Blocks.OfType<Table>().First();
			var group = table.RowGroups.First();

			foreach (var item in Model.TableContent)
			{
				var row = new TableRow();

				row.Cells.Add(new TableCell(new Paragraph(new Run(item.Key))));
				row.Cells.Add(new TableCell(new Paragraph(new Run(item.Value))));

				group.Rows.Add(row);
			}
		}

		private void BtnOk_Click(object sender, RoutedEventArgs e)
		{
			Window.GetWindow(this).Close();
		}

		public bool IsValid()
		{
			throw new NotSupportedException();
		}

		public void SetValidationMessage(string message)
		{
			throw new NotSupportedException();
		}
	}
}
