using System.Drawing;
using System.Windows.Forms;

namespace JALBERIO.Setup.Stick.UI.Views
{
    public class DatabaseDialog : Form
    {
        private System.ComponentModel.IContainer components = null;        
        private RichTextBox richTextBox1;

        public DatabaseDialog()
        {
            this.InitializeComponent();           
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        public void SetDatabases(string content)
        {
            this.richTextBox1.Text = content;        
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.richTextBox1 = new System.Windows.Forms.RichTextBox();
            this.SuspendLayout();
            // 
            // richTextBox1
            // 
            this.richTextBox1.Location = new System.Drawing.Point(12, 12);
            this.richTextBox1.Name = "richTextBox1";
            this.richTextBox1.Size = new System.Drawing.Size(454, 220);
            this.richTextBox1.TabIndex = 0;
            this.richTextBox1.Text = "";
            // 
            // DatabaseDialog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(480, 247);
            this.Controls.Add(this.richTextBox1);
            this.Name = "DatabaseDialog";
            this.Text = "Databases";
            this.ResumeLayout(false);

        }

        #endregion
    }
}
