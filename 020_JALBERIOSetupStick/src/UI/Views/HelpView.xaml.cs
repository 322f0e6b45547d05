/*
 * Read-only help page that puts HelpModel's header into the first paragraph of the document and
 * adds one two-column table row per TableContent entry; validation always passes and messages are
 * ignored.
 */
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using JALBERIO.Setup.Stick.Models;

namespace JALBERIO.Setup.Stick.UI.Views
{
    /// <summary>
    /// Interaction logic for HelpView.xaml
    /// </summary>
    public partial class HelpView : UserControl, IViewWithModel<HelpModel>
    {
        public HelpView(HelpModel Model)
        {
            this.InitializeComponent();
            this.Model = Model;

            var doc = this.txtDetails.Document;
            // Requires the XAML document to contain at least one paragraph and one table with a
            // row group; First throws otherwise.
            doc.Blocks.OfType<Paragraph>().First().Inlines.Add(new Run(this.Model.HeaderText));

            var rowGroup = doc.Blocks.OfType<Table>().First().RowGroups.First();
            // Key goes in the left cell and Value in the right, with rows in the order
            // TableContent enumerates.
            foreach (var item in this.Model.TableContent)
            {
                var row = new TableRow();
                row.Cells.Add(new TableCell(new Paragraph(new Run(item.Key))));
                row.Cells.Add(new TableCell(new Paragraph(new Run(item.Value))));
                rowGroup.Rows.Add(row);
            }
        }

        private void BtnOk_Click(object sender, RoutedEventArgs e)
        {
            Window.GetWindow(this).Close();
        }

        public HelpModel Model { get; private set; }
        public bool IsValid()
        {
            return true;
        }

        public void SetValidationMessage(string message)
        {
        }
    }
}
