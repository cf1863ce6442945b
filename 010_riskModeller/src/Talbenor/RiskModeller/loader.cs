using System;
using Talbenor.SIS.GisLink.Library;

namespace Talbenor.RiskModeller
{
    /// <summary>
    /// This class Controls the Mouse Tool Windows
    /// </summary>
    [GisLinkProgram("Risk Modeller", "{\"Tag\":\"Talbenor.RiskModeller\",\"FeatureName\":\"SIS|RiskModel\"}")]
    public partial class loader
    {
        // Our single instance of the application object which represents us in GIS
        readonly SisApplication m_sisApp;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="sisApp"></param>
        public loader(SisApplication sisApp)
        {
            this.m_sisApp = sisApp;

            //create a desktop to work with
            Desktop pDesktop = null;
            // The desktop is taken only to write the start-up profile flags and is released
            // straight away. Any failure here is swallowed, and the ribbon is still built below.
            try
            {
                pDesktop = this.m_sisApp.TakeoverDesktop();
                SetUpVariables(pDesktop);
                pDesktop.Dispose();
            }
            catch
            {
                if (pDesktop != null)
                {
                    pDesktop.Dispose();
                }
            }

            // Buttons appear in the order they are added: the grid button, a separator, then the
            // risk buttons.
            SisRibbonGroup group = this.m_sisApp.RibbonGroup;

            group.Icon = ImageResources.GetIconVariant7();

            //set group caption
            group.Text = AppName;

            //add controls to group - Risk Map Selection Grid here is our normal Risk Mapper code without the new features that are used for Risk Model Plus
            SisRibbonButton button0 = new SisRibbonButton(RiskModelSelectGrid, Launcher);
            button0.Icon = ImageResources.GetIconVariant3();
            button0.Help = HelpSelectGrid;
            button0.Description = DescriptionSelectGrid;
            button0.LargeImage = true;
            // Only the grid button keeps its large image at every ribbon size.
            button0.AlwaysLargeImage = true;

            group.Controls.Add(button0);

            group.Controls.Add(new SisRibbonSeparator());

            // Add the various buttons that replace the GEOTEL Sessions et al
            SisRibbonButton button1 = new SisRibbonButton(RiskModelAttribute, LauncherAttribute);
            button1.Icon = ImageResources.GetIconVariant1();
            button1.Help = HelpAttribute;
            button1.Description = DescriptionAttribute;
            button1.LargeImage = true;

            group.Controls.Add(button1);

            // LifeRispPlus here handles our Attribute Risk Plus
            SisRibbonButton cbutton1 = new SisRibbonButton(RiskModelLife, LauncherPlus);
            // This button is captioned by RiskModelLife but opens the AttributeRiskPlus form, and
            // it shares HelpAttribute with the attribute button.
            cbutton1.Icon = ImageResources.GetIconVariant6();
            cbutton1.Help = HelpAttribute;
            cbutton1.Description = DescriptionAttributePlus;
            cbutton1.LargeImage = true;

            group.Controls.Add(cbutton1);

            SisRibbonButton cbutton3 = new SisRibbonButton(RiskModelQuantity, LauncherQuantity);
            cbutton3.Icon = ImageResources.GetIconVariant2();
            cbutton3.Help = HelpQuantity;
            cbutton3.Description = DescriptionQuantity;
            cbutton3.LargeImage = true;

            group.Controls.Add(cbutton3);

            // This button is captioned by RiskModellerRisk and opens the LifeRisk form.
            SisRibbonButton cbutton0 = new SisRibbonButton(RiskModellerRisk, RiskLauncher);
            cbutton0.Icon = ImageResources.GetIconVariant9();
            cbutton0.Help = HelpRisk;
            cbutton0.Description = DescriptionLife;
            cbutton0.LargeImage = true;

            group.Controls.Add(cbutton0);

            SisRibbonButton cbutton2 = new SisRibbonButton(RiskModelLiner, LauncherLiner);
            cbutton2.Icon = ImageResources.GetIconVariant5();
            cbutton2.Help = HelpLiner;
            cbutton2.Description = DescriptionLiner;
            cbutton2.LargeImage = true;

            group.Controls.Add(cbutton2);

            // This button is captioned by RiskModelQuantityPlus and opens the RouteCost form.
            SisRibbonButton cbutton4 = new SisRibbonButton(RiskModelQuantityPlus, LauncherRouting);
            cbutton4.Icon = ImageResources.GetIconVariant4();
            cbutton4.Help = HelpRouting;
            cbutton4.Description = DescriptionRouting;
            cbutton4.LargeImage = true;

            group.Controls.Add(cbutton4);
        }

        public static string AppName
        {
            get
            {
                return RiskModelTitle;
            }
        }

        // Runs when the ribbon is activated - Sets our profile variables
        private void SetUpVariables(Desktop pDesktop)
        {
            // Runs on every load and sets both keys to KzTrue, overwriting any stored value.
            // Errors are ignored so a failed write cannot stop the ribbon from loading.
            try
            {
                pDesktop.SetProfileStr(StringResources.GetString(1242259133), GisLinkAddIn.Constants.KzTrue);
                pDesktop.SetProfileStr(StringResources.GetString(1242262736), GisLinkAddIn.Constants.KzTrue);
            }
            catch
            {
            }
        }

        private void OnTerminate(object sender, SisClickArgs e)
        {
            //release our Desktop
            e.Desktop.Dispose();
        }

        #region "Launcher Routines"

        /// <summary>
        /// Launches the grid search window
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Launcher(object sender, SisClickArgs e)
        {
            // Each launcher owns e.Desktop for its click. ShowDialog blocks until the form closes,
            // and only then is the desktop disposed, so the form can use it for its whole
            // lifetime.
            FormGrid fgrid = new FormGrid(e.Desktop) { StartPosition = System.Windows.Forms.FormStartPosition.CenterParent };
            fgrid.ShowDialog();
            // release control of our Desktop object
            e.Desktop.Dispose();
        }

        /// <summary>
        /// Launches the Risk Mapping Form
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void RiskLauncher(object sender, SisClickArgs e)
        {
            // Same pattern as above; the RiskType passed in sets the mode of the shared mapping
            // form.
            FormRiskMapping frm_risk_mapping = new FormRiskMapping(e.Desktop, RiskType.LifeRisk) { StartPosition = System.Windows.Forms.FormStartPosition.CenterParent };
            frm_risk_mapping.ShowDialog();
            // release control of our Desktop object
            e.Desktop.Dispose();
        }

        /// <summary>
        /// Launches the Link-Related Risk Mapping
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void LauncherLiner(object sender, SisClickArgs e)
        {
            FormRiskMapping frm_risk_mapping = new FormRiskMapping(e.Desktop, RiskType.LinkRelatedRisk) { StartPosition = System.Windows.Forms.FormStartPosition.CenterParent };
            frm_risk_mapping.ShowDialog();
            // release control of our Desktop object
            e.Desktop.Dispose();
        }

        /// <summary>
        /// Launches the Quantity Risk Mapping
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void LauncherQuantity(object sender, SisClickArgs e)
        {
            FormRiskMapping frm_risk_mapping = new FormRiskMapping(e.Desktop, RiskType.QuantityRisk) { StartPosition = System.Windows.Forms.FormStartPosition.CenterParent };
            frm_risk_mapping.ShowDialog();
            // release control of our Desktop object
            e.Desktop.Dispose();
        }

        /// <summary>
        /// Launches the Attribute Rsk Mapping
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void LauncherAttribute(object sender, SisClickArgs e)
        {
            FormRiskMapping frm_risk_mapping = new FormRiskMapping(e.Desktop, RiskType.AttributeRisk) { StartPosition = System.Windows.Forms.FormStartPosition.CenterParent };
            frm_risk_mapping.ShowDialog();
            // release control of our Desktop object
            e.Desktop.Dispose();
        }

        /// <summary>
        /// Launches the Attribute Risk Plus
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void LauncherPlus(object sender, SisClickArgs e)
        {
            FormRiskMapping frm_risk_mapping = new FormRiskMapping(e.Desktop, RiskType.AttributeRiskPlus) { StartPosition = System.Windows.Forms.FormStartPosition.CenterParent };
            frm_risk_mapping.ShowDialog();
            // release control of our Desktop object
            e.Desktop.Dispose();
        }

        /// <summary>
        /// Launches Our Routing Cost Calculator
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void LauncherRouting(object sender, SisClickArgs e)
        {
            FormRiskMapping frm_risk_mapping = new FormRiskMapping(e.Desktop, RiskType.RouteCost) { StartPosition = System.Windows.Forms.FormStartPosition.CenterParent };
            frm_risk_mapping.ShowDialog();
            // release control of our Desktop object
            e.Desktop.Dispose();
        }

        #endregion

        /// <summary>
        /// Function to return readable text describing the type of risk being produced
        /// </summary>
        /// <param name="riskType"></param>
        /// <returns></returns>
        public static string RiskTypeName(RiskType riskType)
        {
            // Returns riskUnknown for a value outside the enum. RiskTypeFromName maps that text,
            // and also null, back to None.
            switch (riskType)
            {
                case RiskType.AttributeRisk:
                    return attributeRisk;

                case RiskType.AttributeRiskPlus:
                    return attributeRiskPlus;

                case RiskType.LifeRisk:
                    return lifeRisk;

                case RiskType.LinkRelatedRisk:
                    return linkRelatedRisk;

                case RiskType.None:
                    return noneRisk;

                case RiskType.QuantityRisk:
                    return quantityRisk;

                case RiskType.RouteCost:
                    return routeCostRisk;

                default:
                    return riskUnknown;
            }
        }

        /// <summary>
        /// Static Function to return a risk value from its human-readable risk name
        /// </summary>
        /// <param name="riskName"></param>
        /// <returns></returns>
        public static RiskType RiskTypeFromName(string riskName)
        {
            // Rebuilt on every call. The name constants must all differ, or the initializer throws
            // ArgumentException on the duplicate key.
            System.Collections.Generic.Dictionary<string, RiskType> nameMap = new System.Collections.Generic.Dictionary<string, RiskType>()
            {
                {attributeRisk, RiskType.AttributeRisk},
                {attributeRiskPlus, RiskType.AttributeRiskPlus},
                {lifeRisk, RiskType.LifeRisk},
                {linkRelatedRisk, RiskType.LinkRelatedRisk},
                {noneRisk, RiskType.None},
                {quantityRisk, RiskType.QuantityRisk},
                {routeCostRisk, RiskType.RouteCost}
            };

            // The match is exact and case-sensitive, so a name in different letter case returns
            // None.
            return (riskName != null && nameMap.ContainsKey(riskName)) ? nameMap[riskName] : RiskType.None;
        }
    }
}
