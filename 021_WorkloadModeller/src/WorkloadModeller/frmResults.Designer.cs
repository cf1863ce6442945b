using System;
using System.Windows.Forms;

namespace WorkloadModeller
{
	partial class frmResults : Form
	{

		//Form overrides dispose to clean up the component list.
		[System.Diagnostics.DebuggerNonUserCode()]
		protected override void Dispose(bool disposing)
		{
			try
			{
				if ( disposing && components != null )
				{
					components.Dispose();
				}
			}
			finally
			{
				base.Dispose(disposing);
			}
		}

		//Required by the Windows Form Designer
		private System.ComponentModel.IContainer components;

		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
         System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager( typeof( frmResults ));
			this.btnOk = new System.Windows.Forms.Button();
			this.btnPrint = new System.Windows.Forms.Button();
			this.resultsList = new System.Windows.Forms.ListView();
			this.firstColumnHeader = new System.Windows.Forms.ColumnHeader();
			this.secondColumnHeader = new System.Windows.Forms.ColumnHeader();
			this.thirdColumnHeader = new System.Windows.Forms.ColumnHeader();
			this.saveFileDialog = new System.Windows.Forms.SaveFileDialog();
			this.messageLabel = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// btnOk
			// 
			this.btnOk.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
			this.btnOk.Location = new System.Drawing.Point( 292, 390 );
			this.btnOk.Name = EmbeddedStringLoader.GetString( 942383122 );
			this.btnOk.Size = new System.Drawing.Size( 94, 25 );
			this.btnOk.TabIndex = 3;
			this.btnOk.Text = EmbeddedStringLoader.GetString( 942383139 );
			this.btnOk.UseVisualStyleBackColor = true;
			this.btnOk.Click += new System.EventHandler( this.btnPrint_Click );
			// 
			// btnPrint
			// 
			this.btnPrint.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
			this.btnPrint.Location = new System.Drawing.Point( 392, 390 );
			this.btnPrint.Name = EmbeddedStringLoader.GetString( 942370682 );
			this.btnPrint.Size = new System.Drawing.Size( 72, 26 );
			this.btnPrint.TabIndex = 2;
			this.btnPrint.Text = EmbeddedStringLoader.GetString( 942364379 );
			this.btnPrint.UseVisualStyleBackColor = true;
			this.btnPrint.Click += new System.EventHandler( this.btnOk_Click );
			// 
			// resultsList
			// 
			this.resultsList.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom
						| System.Windows.Forms.AnchorStyles.Left
						| System.Windows.Forms.AnchorStyles.Right;
			this.resultsList.Columns.AddRange( new System.Windows.Forms.ColumnHeader[] {
            this.firstColumnHeader,
            this.secondColumnHeader,
            this.thirdColumnHeader} );
			this.resultsList.HideSelection = false;
			this.resultsList.Location = new System.Drawing.Point( 16, 46 );
			this.resultsList.Name = EmbeddedStringLoader.GetString( 942383161 );
			this.resultsList.Size = new System.Drawing.Size( 447, 327 );
			this.resultsList.TabIndex = 4;
			this.resultsList.UseCompatibleStateImageBehavior = false;
			this.resultsList.View = System.Windows.Forms.View.Details;
			// 
			// messageLabel
			// 
			this.messageLabel.AutoSize = true;
			this.messageLabel.Location = new System.Drawing.Point( 16, 13 );
			this.messageLabel.Name = EmbeddedStringLoader.GetString( 942383566 );
			this.messageLabel.Size = new System.Drawing.Size( 29, 13 );
			this.messageLabel.TabIndex = 5;
			this.messageLabel.Text = EmbeddedStringLoader.GetString( 942383583 );
			this.messageLabel.Visible = false;
			// 
			// frmResults
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF( 6F, 13F );
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size( 476, 428 );
			this.Controls.Add( this.messageLabel );
			this.Controls.Add( this.resultsList );
			this.Controls.Add( this.btnOk );
			this.Controls.Add( this.btnPrint );
			this.Icon = ( (System.Drawing.Icon) ( resources.GetObject( EmbeddedStringLoader.GetString( 942368919 ) )));
			this.Name = EmbeddedStringLoader.GetString( 942383596 );
			this.Text = EmbeddedStringLoader.GetString( 942383596 );
			this.Load += new System.EventHandler( this.frmResults_Load );
			this.ResumeLayout( false );
			this.PerformLayout();

		}

      [System.Runtime.CompilerServices.MethodImpl( System.Runtime.CompilerServices.MethodImplOptions.Synchronized )]
      internal System.Windows.Forms.Button GetSaveButton()
      {
         return btnOk;
      }

      [System.Runtime.CompilerServices.MethodImpl( System.Runtime.CompilerServices.MethodImplOptions.Synchronized )]
      internal void SetSaveButton( System.Windows.Forms.Button value )
      {
         if ( btnOk != null )
         {
            btnOk.Click -= new System.EventHandler( this.btnPrint_Click );
         }
         btnOk = value;
         if ( btnOk != null )
         {
            btnOk.Click += new System.EventHandler( this.btnPrint_Click );
         }
      }

      [System.Runtime.CompilerServices.MethodImpl( System.Runtime.CompilerServices.MethodImplOptions.Synchronized )]
      internal System.Windows.Forms.Button GetCloseButton()
      {
         return btnPrint;
      }

      [System.Runtime.CompilerServices.MethodImpl( System.Runtime.CompilerServices.MethodImplOptions.Synchronized )]
      internal void SetCloseButton( System.Windows.Forms.Button value )
      {
         if ( btnPrint != null )
         {
            btnPrint.Click -= new System.EventHandler( this.btnOk_Click );
         }
         btnPrint = value;
         if ( btnPrint != null )
         {
            btnPrint.Click += new System.EventHandler( this.btnOk_Click );
         }
      }

      private System.Windows.Forms.Button btnOk;
      private System.Windows.Forms.Button btnPrint;
      internal System.Windows.Forms.ListView resultsList;
      internal System.Windows.Forms.ColumnHeader firstColumnHeader;
      internal System.Windows.Forms.ColumnHeader secondColumnHeader;
      internal System.Windows.Forms.ColumnHeader thirdColumnHeader;
      internal System.Windows.Forms.SaveFileDialog saveFileDialog;
      internal Label messageLabel;
	}

}
