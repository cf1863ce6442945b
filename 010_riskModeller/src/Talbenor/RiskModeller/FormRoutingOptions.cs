/*
 * Modal dialog in which the user picks a routing engine and expression and, for one engine, an
 * overlay and snap settings. On Load, RoutingExpressions fills the tabs from the desktop handle
 * and this form. On OK the choice is read back from mainTabs, the overlay and snap distance are
 * checked when the engine equals the expression tab's Tag string, and the results go into static
 * fields of FormRiskMapping for the caller to read.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Talbenor.SIS.GisLink.Library;
using Newtonsoft.Json;

namespace Talbenor.RiskModeller
{
	#region "Form Definition"
	public class FormRoutingOptions : System.Windows.Forms.Form
	{
		# region "Windows Components"
		/// <summary>
		/// Desktop handle given to the constructor; used for overlay lookups, messages, picking and
		/// profile storage.
		/// </summary>
		private Talbenor.SIS.GisLink.Library.Desktop sis = null;
		private System.ComponentModel.IContainer components;
		internal System.Windows.Forms.Button cancelButton;
		internal System.Windows.Forms.Button okButton;
		internal System.Windows.Forms.TabControl mainTabs;
		internal System.Windows.Forms.TabPage expressionTab;
		internal System.Windows.Forms.TextBox overlayNumberBox;
		internal System.Windows.Forms.Button pickOverlayButton;
		internal System.Windows.Forms.Label overlayLabel;
		internal System.Windows.Forms.Label engineLabel;
		internal System.Windows.Forms.ComboBox engineCombo;
		internal System.Windows.Forms.TreeView expressionTree;
		internal System.Windows.Forms.CheckBox snapIn2DCheck;
		internal System.Windows.Forms.TextBox snapRadiusBox;
		internal System.Windows.Forms.Label snapRadiusLabel;
		internal System.Windows.Forms.TabPage overlayTab;
		internal System.Windows.Forms.ListBox overlayList;
		internal System.Windows.Forms.TabPage itemsTab;
		internal System.Windows.Forms.ListBox itemsList;
		#endregion

		public FormRoutingOptions(Talbenor.SIS.GisLink.Library.Desktop Sis) 
		{ 
			InitializeComponent(); 
			this.sis = Sis; 
		}
		#region "Form Events"
		private void FormRoutingOptions_Load(object sender, System.EventArgs e)
		{
			Talbenor.Routing.RoutingExpressions.SetUpRoutingTabCtrl(this.sis, 
				Talbenor.Routing.RoutingCommand.RoutingMapping, this);
		}
		/// <summary>
		/// Turns the outgoing selection back to black and the incoming node blue, so the current
		/// choice stays marked in the owner-drawn tree.
		/// </summary>
		private void treeViewRoutingSis_BeforeSelect(object sender, System.Windows.Forms.TreeViewCancelEventArgs e)
		{
			if(this.expressionTree.SelectedNode != null)
			{ 
				this.expressionTree.SelectedNode.ForeColor = System.Drawing.Color.Black; 
			}
			e.Node.ForeColor = System.Drawing.Color.Blue;
		}
		private void treeViewRoutingSis_DrawNode(object sender, System.Windows.Forms.DrawTreeNodeEventArgs e)
		{
			// When the tree loses focus the default drawing would hide the selection, so a
			// selected node is given its blue colour before it is drawn by default.
			if((e.State & System.Windows.Forms.TreeNodeStates.Selected) != 0 && 
				!this.expressionTree.Focused)
			{ 
				e.Node.ForeColor = System.Drawing.Color.Blue; 
				e.DrawDefault = true; 
				return; 
			}
			// Both paths draw by default; they differ only in whether a selected node is
			// recoloured first.
			e.DrawDefault = true;
		}
		/// <summary>
		/// All three tabs get a Tag in InitializeComponent, so Tag.ToString does not meet null
		/// here.
		/// </summary>
		private void tabCtrlRoutingEngine_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if(this.mainTabs.SelectedTab.Tag.ToString() == StringResources.GetString(1242258629)) 
				this.expressionTree.Focus();
		}
		private void FormRoutingOptions_Shown(object sender, System.EventArgs e)
		{
			this.expressionTree.Focus();
		}
		private void btnDone_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = System.Windows.Forms.DialogResult.Cancel; 
			this.Close();
		}
		/// <summary>
		/// When no expression is selected no field is written, yet the dialog still returns OK.
		/// </summary>
		private void btnRun_Click(object sender, System.EventArgs e)
		{
			string criteria, overlay;
			double snapDistn;

			if(Talbenor.Routing.RoutingExpressions.GetSelectedRoutingExpression(this.mainTabs, 
				out criteria, out string rscriteria, out string rscond, out string rsunits))
			{
				// An overlay number below 0 or a snap distance of 0 or less shows a message and
				// returns before DialogResult is set, so the dialog stays open; a distance of 0.0
				// gives the second message.
				if(criteria == StringResources.GetString(1242258629))
				{
					Talbenor.Routing.RoutingExpressions.GetSisRoutingParameters(this.mainTabs, 
						out string nogo, out overlay, out snapDistn, out bool in2D);
					if(Talbenor.Routing.RoutingExpressions.GetOverlayNo(this.sis, overlay) < 0) 
					{ 
						this.sis.ShowUI(StringResources.GetString(1242262355), StringResources.GetString(1242244706)); 
						return;
					}
					if(snapDistn <= 0.0) 
					{ 
						this.sis.ShowUI(StringResources.GetString(1242262355), StringResources.GetString(1242245548));  
						return;
					}
					// Reached only after both checks pass.
					FormRiskMapping.SisRoutingNoGoArea = nogo;
					FormRiskMapping.SisRoutingOverlay = overlay;
					FormRiskMapping.SisRoutingSnapRadius = snapDistn;
					FormRiskMapping.SisRoutingSnapIn2D = in2D;
				}
				FormRiskMapping.RoutingEngine = criteria;
				FormRiskMapping.RoutingExpressionName = rscriteria;
				FormRiskMapping.RoutingExpression = rscond;
				FormRiskMapping.RoutingUnits = rsunits;
			}

			// On a dialog shown with ShowDialog, setting DialogResult closes it.
			this.DialogResult = System.Windows.Forms.DialogResult.OK;
		}
		/// <summary>
		/// An overlay number of -1 keeps the plain hint; any other number is formatted into it.
		/// ShowUI replies with JSON whose PickedOverlay becomes an int, read back as text via
		/// GetStr and saved to the profile. Exceptions are swallowed, so one thrown before the box
		/// is written leaves box and profile as they were.
		/// </summary>
		private void btnRoutingSisOverlay_Click(object sender, System.EventArgs e)
		{
			try 
			{ 
				int no = Talbenor.Routing.RoutingExpressions.GetOverlayNo(this.sis, 
					this.overlayNumberBox.Text);

				string hint = StringResources.GetString(1242245606);
				if(no != -1)
				{ 
					hint = string.Format(StringResources.GetString(1242245429), no); 
				}
				int overlay = Convert.ToInt32(JsonConvert.DeserializeObject<JsonShowUiResponse>(
					this.sis.ShowUI(StringResources.GetString(1242245448), hint)).PickedOverlay); 
				this.overlayNumberBox.Text = this.sis.GetStr(5, overlay, StringResources.GetString(1242267551));
				this.sis.SetProfileStr(StringResources.GetString(1242258664), this.overlayNumberBox.Text);
			} 
			catch 
			{ 
			}
		}
		#endregion

		#region "Windows Form Designer generated code"
		protected override void Dispose(bool disposing)
		{ 
			if(disposing && this.components != null) this.components.Dispose(); base.Dispose(disposing); 
		}
		/// <summary>
		/// The tab Tags set here feed the tab-change handler, and the tree is owner-drawn, so its
		/// DrawNode handler must stay wired.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = 
				new System.ComponentModel.ComponentResourceManager(typeof(FormRoutingOptions)); 
			this.cancelButton = new System.Windows.Forms.Button(); 
			this.okButton = new System.Windows.Forms.Button(); 
			this.mainTabs = new System.Windows.Forms.TabControl(); 
			this.expressionTab = new System.Windows.Forms.TabPage(); 
			this.overlayNumberBox = new System.Windows.Forms.TextBox(); 
			this.pickOverlayButton = new System.Windows.Forms.Button(); 
			this.overlayLabel = new System.Windows.Forms.Label(); 
			this.engineLabel = new System.Windows.Forms.Label(); 
			this.engineCombo = new System.Windows.Forms.ComboBox(); 
			this.expressionTree = new System.Windows.Forms.TreeView(); 
			this.snapIn2DCheck = new System.Windows.Forms.CheckBox(); 
			this.snapRadiusBox = new System.Windows.Forms.TextBox(); 
			this.snapRadiusLabel = new System.Windows.Forms.Label(); 
			this.overlayTab = new System.Windows.Forms.TabPage(); 
			this.overlayList = new System.Windows.Forms.ListBox(); 
			this.itemsTab = new System.Windows.Forms.TabPage(); 
			this.itemsList = new System.Windows.Forms.ListBox(); 
			this.mainTabs.SuspendLayout();
			this.expressionTab.SuspendLayout(); 
			this.overlayTab.SuspendLayout(); 
			this.itemsTab.SuspendLayout(); 
			this.SuspendLayout();
			// cancelButton
			this.cancelButton.Anchor = ((System.Windows.Forms.AnchorStyles)
				(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)); 
			this.cancelButton.Location = new System.Drawing.Point(266, 420); 
			this.cancelButton.Name = StringResources.GetString(1242245498); 
			this.cancelButton.Size = new System.Drawing.Size(78, 24); 
			this.cancelButton.TabIndex = 13; 
			this.cancelButton.TabStop = false; 
			this.cancelButton.Text = StringResources.GetString(1242260576); 
			this.cancelButton.UseVisualStyleBackColor = true; 
			this.cancelButton.Click += new System.EventHandler(this.btnDone_Click);
			// okButton
			this.okButton.Anchor = ((System.Windows.Forms.AnchorStyles)
				(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)); 
			this.okButton.Location = new System.Drawing.Point(184, 420); 
			this.okButton.Name = StringResources.GetString(1242245271); 
			this.okButton.Size = new System.Drawing.Size(78, 24); 
			this.okButton.TabIndex = 12; 
			this.okButton.Text = StringResources.GetString(1242267348); 
			this.okButton.UseVisualStyleBackColor = true; 
			this.okButton.Click += new System.EventHandler(this.btnRun_Click);
			// mainTabs
			this.mainTabs.Controls.Add(this.expressionTab); 
			this.mainTabs.Controls.Add(this.overlayTab); 
			this.mainTabs.Controls.Add(this.itemsTab); 
			this.mainTabs.Location = new System.Drawing.Point(10, 12); 
			this.mainTabs.Name = StringResources.GetString(1242245252); 
			this.mainTabs.SelectedIndex = 0; 
			this.mainTabs.Size = new System.Drawing.Size(334, 350); 
			this.mainTabs.TabIndex = 14; 
			this.mainTabs.SelectedIndexChanged += new System.EventHandler(this.tabCtrlRoutingEngine_SelectedIndexChanged);
			// expressionTab
			this.expressionTab.Controls.Add(this.overlayNumberBox); 
			this.expressionTab.Controls.Add(this.pickOverlayButton); 
			this.expressionTab.Controls.Add(this.overlayLabel); 
			this.expressionTab.Controls.Add(this.engineLabel); 
			this.expressionTab.Controls.Add(this.engineCombo); 
			this.expressionTab.Controls.Add(this.expressionTree); 
			this.expressionTab.Controls.Add(this.snapIn2DCheck); 
			this.expressionTab.Controls.Add(this.snapRadiusBox); 
			this.expressionTab.Controls.Add(this.snapRadiusLabel); 
			this.expressionTab.Location = new System.Drawing.Point(4, 22); 
			this.expressionTab.Name = StringResources.GetString(1242245308); 
			this.expressionTab.Padding = new System.Windows.Forms.Padding(3); 
			this.expressionTab.Size = new System.Drawing.Size(326, 324); 
			this.expressionTab.TabIndex = 0; 
			this.expressionTab.Tag = StringResources.GetString(1242258629); 
			this.expressionTab.Text = StringResources.GetString(1242258629); 
			this.expressionTab.UseVisualStyleBackColor = true;
			// overlayNumberBox
			this.overlayNumberBox.Anchor = ((System.Windows.Forms.AnchorStyles)
				((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right))); 
			this.overlayNumberBox.Location = new System.Drawing.Point(79, 268); 
			this.overlayNumberBox.Name = StringResources.GetString(1242245295); 
			this.overlayNumberBox.Size = new System.Drawing.Size(206, 20); 
			this.overlayNumberBox.TabIndex = 44;
			// pickOverlayButton
			this.pickOverlayButton.Anchor = ((System.Windows.Forms.AnchorStyles)
				(System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)); 
			this.pickOverlayButton.Location = new System.Drawing.Point(291, 267); 
			this.pickOverlayButton.Name = StringResources.GetString(1242245338); 
			this.pickOverlayButton.Size = new System.Drawing.Size(27, 24); 
			this.pickOverlayButton.TabIndex = 43; 
			this.pickOverlayButton.Text = StringResources.GetString(1242245118); 
			this.pickOverlayButton.UseVisualStyleBackColor = true; 
			this.pickOverlayButton.Click += new System.EventHandler(this.btnRoutingSisOverlay_Click);
			// overlayLabel
			this.overlayLabel.AutoSize = true; 
			this.overlayLabel.Location = new System.Drawing.Point(6, 271); 
			this.overlayLabel.Name = StringResources.GetString(1242245366); 
			this.overlayLabel.Size = new System.Drawing.Size(47, 13); 
			this.overlayLabel.TabIndex = 42; 
			this.overlayLabel.Text = StringResources.GetString(1242261640);
			// engineLabel
			this.engineLabel.AutoSize = true; 
			this.engineLabel.Location = new System.Drawing.Point(6, 242); 
			this.engineLabel.Name = StringResources.GetString(1242245347); 
			this.engineLabel.Size = new System.Drawing.Size(60, 13); 
			this.engineLabel.TabIndex = 2; 
			this.engineLabel.Text = StringResources.GetString(1242245139);
			// engineCombo
			this.engineCombo.DropDownStyle = 
				System.Windows.Forms.ComboBoxStyle.DropDownList; 
			this.engineCombo.FormattingEnabled = true; 
			this.engineCombo.Location = new System.Drawing.Point(79, 239); 
			this.engineCombo.Name = StringResources.GetString(1242245122); 
			this.engineCombo.Size = new System.Drawing.Size(205, 21); 
			this.engineCombo.TabIndex = 1;
			// expressionTree
			this.expressionTree.Anchor = ((System.Windows.Forms.AnchorStyles)
				((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right))); 
			this.expressionTree.DrawMode = 
				System.Windows.Forms.TreeViewDrawMode.OwnerDrawAll; 
			this.expressionTree.Location = new System.Drawing.Point(6, 6); 
			this.expressionTree.Name = StringResources.GetString(1242245179); 
			this.expressionTree.Size = new System.Drawing.Size(312, 227); 
			this.expressionTree.TabIndex = 0; 
			this.expressionTree.DrawNode += new System.Windows.Forms.DrawTreeNodeEventHandler(this.treeViewRoutingSis_DrawNode); 
			this.expressionTree.BeforeSelect += new System.Windows.Forms.TreeViewCancelEventHandler(this.treeViewRoutingSis_BeforeSelect);
			// snapIn2DCheck
			this.snapIn2DCheck.Anchor = ((System.Windows.Forms.AnchorStyles)
				((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left))); 
			this.snapIn2DCheck.AutoSize = true; 
			this.snapIn2DCheck.Location = new System.Drawing.Point(149, 302); 
			this.snapIn2DCheck.Name = StringResources.GetString(1242245210); 
			this.snapIn2DCheck.Size = new System.Drawing.Size(79, 17); 
			this.snapIn2DCheck.TabIndex = 1; 
			this.snapIn2DCheck.Text = StringResources.GetString(1242245237);
			this.snapIn2DCheck.UseVisualStyleBackColor = true;
			// snapRadiusBox
			this.snapRadiusBox.Anchor = ((System.Windows.Forms.AnchorStyles)
				((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left))); 
			this.snapRadiusBox.Font = 
				new System.Drawing.Font(StringResources.GetString(1242245220), 8.25F, System.Drawing.FontStyle.Regular, 
				System.Drawing.GraphicsUnit.Point, ((System.Byte)(0))); 
			this.snapRadiusBox.Location = new System.Drawing.Point(79, 299); 
			this.snapRadiusBox.Name = StringResources.GetString(1242246041); 
			this.snapRadiusBox.Size = new System.Drawing.Size(51, 20); 
			this.snapRadiusBox.TabIndex = 40;
			// snapRadiusLabel
			this.snapRadiusLabel.Anchor = ((System.Windows.Forms.AnchorStyles)
				((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left))); 
			this.snapRadiusLabel.AutoSize = true; 
			this.snapRadiusLabel.Font = 
				new System.Drawing.Font(StringResources.GetString(1242260287), 12F, 
				System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World, 
				((System.Byte)(0)));
			this.snapRadiusLabel.Location = new System.Drawing.Point(6, 300); 
			this.snapRadiusLabel.Name = StringResources.GetString(1242246066); 
			this.snapRadiusLabel.Size = new System.Drawing.Size(55, 15); 
			this.snapRadiusLabel.TabIndex = 38; 
			this.snapRadiusLabel.Text = StringResources.GetString(1242246060);
			// overlayTab
			this.overlayTab.Controls.Add(this.overlayList); 
			this.overlayTab.Location = new System.Drawing.Point(4, 22); 
			this.overlayTab.Name = StringResources.GetString(1242246109); 
			this.overlayTab.Padding = new System.Windows.Forms.Padding(3); 
			this.overlayTab.Size = new System.Drawing.Size(326, 324); 
			this.overlayTab.TabIndex = 1; 
			this.overlayTab.Tag = StringResources.GetString(1242251519); 
			this.overlayTab.Text = StringResources.GetString(1242251519); 
			this.overlayTab.UseVisualStyleBackColor = true;
			// overlayList
			this.overlayList.Anchor = ((System.Windows.Forms.AnchorStyles)
				((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right))); 
			this.overlayList.FormattingEnabled = true; 
			this.overlayList.Location = new System.Drawing.Point(6, 6); 
			this.overlayList.Name = StringResources.GetString(1242246095); 
			this.overlayList.Size = new System.Drawing.Size(314, 303); 
			this.overlayList.TabIndex = 1;
			// itemsTab
			this.itemsTab.Controls.Add(this.itemsList); 
			this.itemsTab.Location = new System.Drawing.Point(4, 22); 
			this.itemsTab.Name = StringResources.GetString(1242246137); 
			this.itemsTab.Padding = new System.Windows.Forms.Padding(3); 
			this.itemsTab.Size = new System.Drawing.Size(326, 324); 
			this.itemsTab.TabIndex = 2; 
			this.itemsTab.Tag = StringResources.GetString(1242245911); 
			this.itemsTab.Text = StringResources.GetString(1242245892); 
			this.itemsTab.UseVisualStyleBackColor = true;
			// itemsList
			this.itemsList.Anchor = ((System.Windows.Forms.AnchorStyles)
				(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right))); 
			this.itemsList.FormattingEnabled = true; 
			this.itemsList.Location = new System.Drawing.Point(6, 6); 
			this.itemsList.Name = StringResources.GetString(1242245941); 
			this.itemsList.Size = new System.Drawing.Size(314, 303); 
			this.itemsList.TabIndex = 1;
			// FormRoutingOptions
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F); 
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font; 
			this.ClientSize = new System.Drawing.Size(356, 456); 
			this.Controls.Add(this.mainTabs); 
			this.Controls.Add(this.cancelButton); 
			this.Controls.Add(this.okButton); 
			this.Icon = (System.Drawing.Icon)(resources.GetObject(StringResources.GetString(1242265733))); 
			this.Name = StringResources.GetString(1242245923); 
			this.Text = StringResources.GetString(1242245978); 
			this.Load += new System.EventHandler(this.FormRoutingOptions_Load); 
			this.Shown += new System.EventHandler(this.FormRoutingOptions_Shown); 
			this.mainTabs.ResumeLayout(false);
			this.expressionTab.ResumeLayout(false); 
			this.expressionTab.PerformLayout(); 
			this.overlayTab.ResumeLayout(false); 
			this.itemsTab.ResumeLayout(false); 
			this.ResumeLayout(false);
		}
		#endregion
	}
	#endregion
}
