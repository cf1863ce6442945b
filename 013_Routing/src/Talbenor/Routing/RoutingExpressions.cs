/*
 * Gathers routing expressions from two sources and fills a routing dialog with them: JSON objects
 * stored under NOL keys, read through the Desktop object, and engine folders or DLLs found beside
 * the application. SetUpRoutingTabCtrl finds the dialog's controls, removes tabs the command does
 * not use, fills the SIS tree and the OSRM and Valhalla lists, and restores the last choices saved
 * in the profile. Once the user has chosen, GetSelectedRoutingExpression and
 * GetSisRoutingParameters read those choices back from the same tab layout. Both readers rely on
 * page 0 being the SIS tab and on tab Tags naming the engines, so setup must run first.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using AeroWizard;
using Talbenor.SIS.GisLink.Library;
using Newtonsoft.Json;

namespace Talbenor.Routing{ 
  public class RoutingExpressions
  {
    /// <summary>
    /// Expressions in NOL scan order, with each FullName held once.
    /// </summary>
    List<RoutingExpression> m_expressions;

    public RoutingExpressions()
    {
      m_expressions = new List<RoutingExpression>();
    }
    /// <summary>
    /// Walks every NOL and keeps each key that carries the routing prefix, deserialising its JSON
    /// object into a RoutingExpression that also records the NOL's catalog name.
    /// </summary>
    public RoutingExpressions(Desktop Sis)
    {
      m_expressions = new List<RoutingExpression>();

      for (int i = 0; i < Sis.GetNumNol(); i++)
      {
        string keysStr = Sis.GetStr(8, i, "SIS EXTERNAL NOL KEYS");
        if (!string.IsNullOrWhiteSpace(keysStr))
        {
          string nolName = Sis.GetStr(8, i, "SIS EXTERNAL CATALOG NAME");
          // NOL keys come back as one tab-separated string, so a NOL holding keys "A\tB" yields
          // two candidates.
          string[] keys = keysStr.Split(new char[] { '\t' });
          foreach (string key in keys)
          {
            // The IndexOf check drops duplicates: when two NOLs hold the same key, only the copy
            // from the lower-numbered NOL is kept.
            if ((key.StartsWith(ImplicitObjectConstants.ROUTING)) && IndexOf(key) == -1)
            {
              DataContainer dataObject = JsonConvert.DeserializeObject<DataContainer>(Sis.GetImplicitNolObject("Routing_Expression", key));
              m_expressions.Add(new RoutingExpression()
              {
                FullName = key,
                Title = dataObject.DataObject.Title,
                Description = dataObject.DataObject.Description,
                Expression = dataObject.DataObject.Value.Expression,
                Units = dataObject.DataObject.Value.Units,
                Nol = nolName
              });
            }
          }
        }
      }
    }

    public List<RoutingExpression> Expressions
    {
      get { return m_expressions; }
    }

    /// <summary>
    /// Linear search by exact, case-sensitive FullName; returns -1 when nothing matches or the list
    /// is empty.
    /// </summary>
    public int IndexOf(string FullName)
    {
      int retval = -1;
      for (int i = 0; i < m_expressions.Count; i++)
      {
        if (m_expressions[i].FullName == FullName)
        {
          retval = i;
          break;
        }
      }
      return retval;
    }

    /// <summary>
    /// Add's routing expression's and GisLink services to the routing form UI
    /// </summary>
    public static void SetUpRoutingTabCtrl(Desktop sis, RoutingCommand rcmd, Form frm)
    {
      TabControl tabCtrl = null;
      // This flag is never cleared here, so the "Shortest fastest" node is always added to the SIS
      // tree.
      bool bAddShortestAndStraightLine = true;
      bool bIsochrones = true;
      // Only the LinkPoints command sets this, and it is passed on as PopulateSisTree's
      // AddStraightLine, so only that command gets the "Straight line" node.
      bool bLinkPoints = false;
      bool bManyToMany = true;

      TreeView tvSis = null;
      ListBox lbOsrm = null;
      ListBox lbValhalla = null;
      CheckBox cbIsochroneReversDir = null;
      CheckBox cbValhallaLL = null;
      ComboBox spatialFilter = null;
      TextBox networkOverlayTextBox = null;
      TextBox networkNodesTextBox = null;
      CheckBox cb2D = null;
      Label Label5 = null;
      Button LinkManager = null;
      // The form hosts the tab control either directly or on the first page of a WizardControl,
      // and the isochrone and lat-long checkboxes sit directly on the form. When several controls
      // match, the last one visited wins.
      foreach (Control ctrl in frm.Controls)
      {
        if (ctrl is TabControl)
        {
          tabCtrl = (TabControl)ctrl;
          // Page order is fixed: page 0 holds the SIS tree and its settings, page 1 the OSRM list
          // and page 2 the Valhalla list.
          foreach (Control ctrl1 in tabCtrl.TabPages[0].Controls)
          {
            if (ctrl1 is TreeView)
            {
              tvSis = (TreeView)ctrl1;
            }
            else if (ctrl1 is ComboBox)
            {
              spatialFilter = (ComboBox)ctrl1;
            }
            else if (ctrl1.Name == "cbOverlay")
            {
              networkOverlayTextBox = (TextBox)ctrl1;
            }
            else if (ctrl1.Name == "tbSnapRadius")
            {
              networkNodesTextBox = (TextBox)ctrl1;
            }
            else if (ctrl1.Name == "cb2D")
            {
              cb2D = (CheckBox)ctrl1;
            }
            else if (ctrl1.Name == "Label5")
            {
              Label5 = (Label)ctrl1;
            }
            else if (ctrl1.Name == "btnLinkManager")
            {
              LinkManager = (Button)ctrl1;
            }
          }

          foreach (Control ctrl2 in tabCtrl.TabPages[1].Controls)
          {
            if (ctrl2 is ListBox)
            {
              lbOsrm = (ListBox)ctrl2;
            }
          }

          foreach (Control ctrl3 in tabCtrl.TabPages[2].Controls)
          {
            if (ctrl3 is ListBox)
            {
              lbValhalla = (ListBox)ctrl3;
            }
          }
        }
        else if (ctrl is WizardControl)
        {
          foreach (Control ctrl0 in (ctrl as WizardControl).Pages[0].Controls)
          {
            if (ctrl0 is TabControl)
            {
              tabCtrl = (TabControl)ctrl0;
              foreach (Control ctrl1 in tabCtrl.TabPages[0].Controls)
              {
                if (ctrl1 is TreeView)
                {
                  tvSis = (TreeView)ctrl1;
                }
                else if (ctrl1 is ComboBox)
                {
                  spatialFilter = (ComboBox)ctrl1;
                }
                else if (ctrl1.Name == "cbOverlay")
                {
                  networkOverlayTextBox = (TextBox)ctrl1;
                }
                else if (ctrl1.Name == "tbSnapRadius")
                {
                  networkNodesTextBox = (TextBox)ctrl1;
                }
                else if (ctrl1.Name == "cb2D")
                {
                  cb2D = (CheckBox)ctrl1;
                }
                else if (ctrl1.Name == "Label5")
                {
                  Label5 = (Label)ctrl1;
                }
                else if (ctrl1.Name == "btnLinkManager")
                {
                  LinkManager = (Button)ctrl1;
                }
              }
              foreach (Control ctrl2 in tabCtrl.TabPages[1].Controls)
              {
                if (ctrl2 is ListBox)
                {
                  lbOsrm = (ListBox)ctrl2;
                }
              }

              foreach (Control ctrl3 in tabCtrl.TabPages[2].Controls)
              {
                if (ctrl3 is ListBox)
                {
                  lbValhalla = (ListBox)ctrl3;
                }
              }
            }
          }
        }
        else
        {
          if (ctrl is CheckBox)
          {
            if (ctrl.Name == "cbIsoReverse")
            {
              cbIsochroneReversDir = (CheckBox)ctrl;
            }
            else if (ctrl.Name == "cbValhallLL")
            {
              cbValhallaLL = (CheckBox)ctrl;
            }
          }
        }
      }

      // Each command picks which engine tabs stay. For example, Isochrones hides the overlay box,
      // its label and the link manager and drops the OSRM tab, while MultiPoint, FindNearest,
      // Itinerary and RiskModellerRouteCost drop the Valhalla tab.
      switch (rcmd)
      {
        case RoutingCommand.Isochrones:
          bIsochrones = false;
          Label5.Visible = false;
          networkOverlayTextBox.Visible = false;
          LinkManager.Visible = false;
          break;
        case RoutingCommand.LinkPoints:
          bLinkPoints = true;
          break;
        case RoutingCommand.MultiPoint:
          bManyToMany = false;
          break;
        case RoutingCommand.FindNearest:
          bManyToMany = false;
          break;
        case RoutingCommand.Itinerary:
          bManyToMany = false;
          break;
        case RoutingCommand.RiskModellerRouteCost:
          bManyToMany = false;
          break;
        case RoutingCommand.Measure:
          break;
        case RoutingCommand.Directions:
          break;
        // Commands with no case, such as MatchPoints, or its alias Match since it has the same
        // value, show the error but setup still continues with every tab kept.
        default:
          sis.ShowUI("ERROR", "User interface for this command not implemented");
          break;
      }

      // Profile strings hold the user's last engine, expression, filter, snap settings and overlay
      // between runs. Checkboxes are stored as "Yes" or "No".
      string routingEngine = sis.GetProfileStr("RoutingEngineSelected", string.Empty);
      string selectExpression = sis.GetProfileStr("RoutingExpressionSelected", string.Empty);
      RoutingExpressions exprn = new RoutingExpressions(sis);

      PopulateSisTree(tvSis, exprn, bAddShortestAndStraightLine, bLinkPoints, selectExpression);
      LoadSpatialFilters(sis, spatialFilter, true, sis.GetProfileStr("RoutingExpressionFilterSelected", string.Empty));
      if (networkNodesTextBox != null)
      {
        networkNodesTextBox.Text = sis.GetProfileStr("RoutingExpressionSnapRadius", string.Empty);
      }
      if (cb2D != null)
      {
        cb2D.Checked = (sis.GetProfileStr("RoutingExpressionSnapIn2D", "Yes") == "Yes") ? true : false;
      }
      if (networkOverlayTextBox != null)
      {
        string overlayName = sis.GetProfileStr("RoutingExpressionOverlayName", string.Empty);
        // The saved overlay name is restored only while GetOverlayNo still finds it among the
        // visible overlays.
        if (overlayName != string.Empty && GetOverlayNo(sis, overlayName) != -1)
        {
          networkOverlayTextBox.Text = sis.GetProfileStr("RoutingExpressionOverlayName", string.Empty);
        }
      }
      if (cbIsochroneReversDir != null)
      {
        cbIsochroneReversDir.Checked = (sis.GetProfileStr("RoutingExpressionReversDir", "No") == "Yes") ? true : false;
      }
      if (cbValhallaLL != null)
      {
        cbValhallaLL.Checked = (sis.GetProfileStr("RoutingExpressionValhallaLL", "No") == "Yes") ? true : false;
      }

      // Tabs are matched by their Tag text rather than by position.
      if (!bIsochrones)
      {
        foreach (TabPage tp in tabCtrl.TabPages)
        {
          if (tp.Tag.ToString() == "OSRM")
          {
            tabCtrl.TabPages.Remove(tp);
          }
        }
      }
      else
      {
        PopulateOsrmList(sis, lbOsrm, selectExpression);
      }

      if (!bManyToMany)
      {
        foreach (TabPage tp in tabCtrl.TabPages)
        {
          if (tp.Tag.ToString().ToUpper() == "VALHALLA")
          {
            tabCtrl.TabPages.Remove(tp);
          }
        }
      }
      else
      {
        PopulateValhallaList(sis, lbValhalla, selectExpression);
      }

      // The saved engine name is compared case-sensitively here, while GetIndexOfTabWithTag
      // ignores case when matching tab tags.
      switch (routingEngine ?? string.Empty)
      {
        case "SIS":
          tabCtrl.SelectedIndex = GetIndexOfTabWithTag(tabCtrl, "SIS");
          break;
        case "OSRM":
          tabCtrl.SelectedIndex = GetIndexOfTabWithTag(tabCtrl, "OSRM");
          break;
        case "VALHALLA":
          tabCtrl.SelectedIndex = GetIndexOfTabWithTag(tabCtrl, "VALHALLA");
          break;
        default:
          break;
      }
    }

    /// <summary>
    /// Chooses the source from the name's prefix: routing-prefixed names are looked up in the NOL
    /// expressions, while OSRM and Valhalla names, plain or third-party, are looked up in the
    /// NOL-held third-party list. Returns null when the prefix is unknown or no FullName matches.
    /// </summary>
    public static RoutingExpression GetRoutingExpressionFromNols(Desktop Sis, string ExpressionFullName)
    {
      RoutingExpression retval = null;

      if (ExpressionFullName.StartsWith(ImplicitObjectConstants.ROUTING))
      {
        RoutingExpressions rExprs = new RoutingExpressions(Sis);
        foreach (RoutingExpression rExpr in rExprs.Expressions)
        {
          if (rExpr.FullName == ExpressionFullName)
          {
            retval = rExpr;
            break;
          }
        }
      }
      else if (ExpressionFullName.StartsWith(RoutingEngine.OSRM) || ExpressionFullName.StartsWith(RoutingEngine.THIRD_PART_OSRM))
      {
        List<RoutingExpression> rExprs = Get3rdPartyRouting(Sis, RoutingEngine.OSRM);
        foreach (RoutingExpression rExpr in rExprs)
        {
          if (rExpr.FullName == ExpressionFullName)
          {
            retval = rExpr;
            break;
          }
        }
      }
      else if (ExpressionFullName.StartsWith(RoutingEngine.Valhalla) || ExpressionFullName.StartsWith(RoutingEngine.THIRD_PART_VALHALLA))
      {
        List<RoutingExpression> rExprs = Get3rdPartyRouting(Sis, RoutingEngine.Valhalla);
        foreach (RoutingExpression rExpr in rExprs)
        {
          if (rExpr.FullName == ExpressionFullName)
          {
            retval = rExpr;
            break;
          }
        }
      }
      return retval;
    }

    /// <summary>
    /// Returns the index of the first visible overlay whose catalog name equals OverlayName, or -1
    /// when the name is empty or no overlay matches.
    /// </summary>
    public static int GetOverlayNo(Desktop sis, string OverlayName)
    {
      int retval = -1;
      if (!string.IsNullOrEmpty(OverlayName))
      {
        // The overlay count is read again from Desktop on each pass of the loop.
        for (int j = 0; j < sis.GetInt(4, 0, "NOVERLAYS"); j++)
        {
          // An exception raised while reading overlay j is swallowed, and the search moves on to j
          // + 1.
          try
          {
            if (sis.GetInt(5, j, "VISIBLE") > 0)
            {
              if (sis.GetStr(5, j, "SIS EXTERNAL CATALOG NAME") == OverlayName)
              {
                retval = j;
                break;
              }
            }
          }
          catch { }
        }
      }
      return retval;
    }

    /// <summary>
    /// Refills the combo with the spatial filters from the NOL catalog and selects SelectThis if it
    /// is present. For example, a catalog "A\tB" with AddNoneOption set gives the items [NONE, A,
    /// B], and SelectThis "B" selects index 2.
    /// </summary>
    public static void LoadSpatialFilters(Desktop sis, ComboBox cb, bool AddNoneOption, string SelectThis)
    {
      cb.Items.Clear();
      cb.Text = string.Empty;
      // Convert.ToInt32(false) passes 0 as the catalog call's second argument.
      string[] filters = sis.NolCatalog(ImplicitObjectConstants.SPATIAL, Convert.ToInt32(false)).Split(new char[] { '\t' });

      if (AddNoneOption)
      {
        cb.Items.Add(ImplicitObjectConstants.NONE);
      }

      int selectIndex = -1;
      foreach (string filter in filters)
      {
        if (!string.IsNullOrWhiteSpace(filter))
        {
          cb.Items.Add(filter);
          if (filter == SelectThis)
          {
            selectIndex = cb.Items.Count - 1;
          }
        }
      }

      // When SelectThis is absent, nothing is selected, because Items.Clear has already removed
      // the earlier selection.
      if (selectIndex != -1) 
        cb.SelectedIndex = selectIndex;
    }

    /// <summary>
    /// Case-insensitive match on each page's Tag; returns -1 when no page carries the tag.
    /// </summary>
    private static int GetIndexOfTabWithTag(TabControl tc, string Tag)
    {
      int retval = -1;
      for (int i = 0; i < tc.TabPages.Count; i++)
      {
        if (tc.TabPages[i].Tag.ToString().ToUpper() == Tag.ToUpper())
        {
          retval = i;
          break;
        }
      }
      return retval;
    }

    /// <summary>
    /// Builds the SIS tree in three parts: an optional "Shortest fastest" node first, then one
    /// parent node per NodeName with one child per ExpressionName, then an optional "Straight line"
    /// node. The node whose expression FullName equals SelectTag is selected, and if several match,
    /// the last one wins.
    /// </summary>
    public static void PopulateSisTree(TreeView tv, RoutingExpressions RoutingExpressions, bool AddShortest, bool AddStraightLine, string SelectTag)
    {
      tv.Nodes.Clear();

      if (AddShortest)
      {
        TreeNode tn = new TreeNode("Shortest fastest") { Tag = new RoutingExpression() { FullName = "Shortest fastest", Expression= ", fastest = True, outputShortestPath = 0, reverseDirection = False", Units="metres"} };
        tv.Nodes.Add(tn);
        if (tn.Tag.ToString() == SelectTag) tv.SelectedNode = tn;
      }

      foreach (RoutingExpression rExpr in RoutingExpressions.Expressions)
      {
        TreeNode tnParent = null;
        // Parents are found by display text, so expressions that share a NodeName are grouped
        // under one parent.
        foreach (TreeNode tnTest in tv.Nodes)
        {
          if (tnTest.Text == rExpr.NodeName)
          {
            tnParent = tnTest;
            break;
          }
        }
        if (tnParent == null)
        {
          tnParent = new TreeNode(rExpr.NodeName);
          // A parent becomes selectable (it gets a Tag) only when its first expression has an
          // expression string but no ExpressionName, so that expression stands for the group
          // itself.
          if (!string.IsNullOrEmpty(rExpr.Expression) & string.IsNullOrWhiteSpace(rExpr.ExpressionName))
          {
            tnParent.Tag = rExpr;
          }
          tv.Nodes.Add(tnParent);
        }

        if (tnParent.Tag != null)
        {
          if (((RoutingExpression)tnParent.Tag).FullName == SelectTag)
          {
            tv.SelectedNode = tnParent;
          }
        }

        // A child is reused when one with the same ExpressionName already exists, so a later
        // duplicate keeps the first expression's Tag.
        TreeNode tn = null;
        foreach (TreeNode tnTest in tnParent.Nodes)
        {
          if (tnTest.Text == rExpr.ExpressionName)
          {
            tn = tnTest;
            break;
          }
        }
        if (tn == null)
        {
          tn = new TreeNode(rExpr.ExpressionName);
          tn.Tag = rExpr;
          tnParent.Nodes.Add(tn);
        }
        if (((RoutingExpression)tn.Tag).FullName == SelectTag)
        {
          tv.SelectedNode = tn;
        }
      }

      if (AddStraightLine)
      {
        TreeNode tn = new TreeNode("Straight line") {Tag = new RoutingExpression() { FullName = "straight line", Expression = "straight line", Units = "metres" } };
        tv.Nodes.Add(tn);
        if (tn.Tag.ToString() == SelectTag) tv.SelectedNode = tn;
      }
    }

    /// <summary>
    /// Reads the choice from the active tab. SIS takes the selected tree node's tag, and OSRM and
    /// Valhalla take the selected item of the list with the given name. Returns false with every
    /// output left empty when no tab is active or nothing is selected. Units are filled only for
    /// SIS.
    /// </summary>
    public static bool GetSelectedRoutingExpression(TabControl tc, out string RoutingEngine, out string ExpressionName, out string RoutingExpressionStr, out string Units)
    {
      bool retval = false;
      RoutingEngine = string.Empty;
      ExpressionName = string.Empty;
      RoutingExpressionStr = string.Empty;
      Units = string.Empty;

      if (tc.SelectedIndex >= 0)
      {
        switch (tc.TabPages[tc.SelectedIndex].Tag.ToString().ToUpper())
        {
          case "SIS":
            foreach (Control ctrl in tc.TabPages[tc.SelectedIndex].Controls)
            {
              if (ctrl is TreeView)
              {
                TreeNode tn = ((TreeView)ctrl).SelectedNode;
                if (tn != null && tn.Tag != null)
                {
                  // Every tagged node in the SIS tree carries a RoutingExpression tag;
                  // a group node whose Tag is null counts as no selection.
                  RoutingExpression expr = (RoutingExpression)tn.Tag;
                  ExpressionName = expr.FullName;
                  RoutingExpressionStr = expr.Expression;
                  Units = expr.Units;
                  RoutingEngine = "SIS";
                  retval = true;
                  // This break exits the control loop once the tree has given a result.
                  break;
                }
              }
            }
            break;
          case "OSRM":
            foreach (Control ctrl in tc.TabPages[tc.SelectedIndex].Controls)
            {
              if (ctrl.Name == "lbOsrmExpression")
              {
                RoutingExpression expr = (RoutingExpression)((ListBox)ctrl).SelectedItem;
                // With no list item selected, the loop ends and the method returns false.
                if (expr == null) break;
                ExpressionName = expr.FullName;
                RoutingExpressionStr = expr.Expression;
                RoutingEngine = "OSRM";
                retval = true;
                break;
              }
            }
            break;
          case "VALHALLA":
            foreach (Control ctrl in tc.TabPages[tc.SelectedIndex].Controls)
            {
              if (ctrl.Name == "lbValhallaExpression")
              {
                RoutingExpression expr = (RoutingExpression)((ListBox)ctrl).SelectedItem;
                if (expr == null) break;
                ExpressionName = expr.FullName;
                RoutingExpressionStr = expr.Expression;
                RoutingEngine = "VALHALLA";
                retval = true;
                break;
              }
            }
            break;
          // A tab whose Tag is not SIS, OSRM or VALHALLA stops the call with an exception instead
          // of returning false.
          default:
            throw new Exception("Tab tag not set or routing not implemnted");
        }
      }
      return retval;
    }

    /// <summary>
    /// Reads the SIS settings from tab page 0 by control name. A hidden or blank control keeps the
    /// output's default: an empty string, 0 or false.
    /// </summary>
    public static void GetSisRoutingParameters(TabControl tc, out string NoGoArea, out string NetworkOverlayName, out double SnapRadius, out bool SnapIn2D)
    {
      NoGoArea = string.Empty;
      NetworkOverlayName = string.Empty;
      SnapRadius = 0;
      SnapIn2D = false;
      foreach (Control ctrl in tc.TabPages[0].Controls)
      {
        switch (ctrl.Name)
        {
          case "cbSpatialFilter":
            // These continue statements skip to the next control on the page, not to the next
            // case.
            if (!ctrl.Visible) continue;
            ComboBox cb = (ComboBox)ctrl;
            if (cb.SelectedIndex == -1) continue;
            NoGoArea = cb.SelectedItem.ToString();
            break;
          case "cbOverlay":
            if (!ctrl.Visible) continue;
            if (string.IsNullOrWhiteSpace(ctrl.Text)) continue;
            NetworkOverlayName = ctrl.Text;
            break;
          case "tbSnapRadius":
            if (!ctrl.Visible) continue;
            if (string.IsNullOrWhiteSpace(ctrl.Text)) continue;
            // If the text does not parse, TryParse sets SnapRadius to 0.
            double.TryParse(ctrl.Text, out SnapRadius);
            break;
          case "cb2D":
            if (!ctrl.Visible) continue;
            CheckBox cb2D = (CheckBox)ctrl;
            SnapIn2D = cb2D.Checked;
            break;
          default:
            break;
        }
      }
    }
    /// <summary>
    /// Lists each DLL in the Murram folder under the application base directory, then the OSRM
    /// expressions held in NOLs, and selects the item whose display text equals SelectExpression.
    /// </summary>
    public static void PopulateOsrmList(Desktop Sis, ListBox lb, string SelectExpression)
    {
      lb.Items.Clear();
      DirectoryInfo di = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory + "\\Murram");
      foreach (FileInfo fi in di.GetFiles("*.dll"))
      {
        // The expression string is "Murram, " followed by the DLL path with each backslash written
        // as "$$".
        RoutingExpression rExpr = new RoutingExpression() { FullName = Common.GetFileNameFirstPartFromFullPath(fi.FullName), Expression = string.Format("Murram, {0}", fi.FullName.Replace("\\", "$$")) };
        lb.Items.Add(rExpr);
      }

      List<RoutingExpression> osrmExprs = Get3rdPartyRouting(Sis, RoutingEngine.OSRM);
      foreach (RoutingExpression rExpr in osrmExprs)
      {
        lb.Items.Add(rExpr);
      }

      int exprIndex = lb.FindStringExact(SelectExpression);
      if (exprIndex == -1 && SelectExpression.ToUpper().StartsWith("3RD-PARTY-OSRM"))
      {
        exprIndex = lb.FindStringExact(SelectExpression.Substring(5));
      }
      if (exprIndex != -1) lb.SetSelected(exprIndex, true);
    }

    /// <summary>
    /// Lists each subfolder of the Valhalla folder under the application base directory, then the
    /// Valhalla expressions held in NOLs, and selects the saved expression by its display text.
    /// </summary>
    public static void PopulateValhallaList(Desktop Sis, ListBox lb, string SelectExpression)
    {
      lb.Items.Clear();

      foreach (string folder in Directory.GetDirectories(AppDomain.CurrentDomain.BaseDirectory + "\\Valhalla"))
      {
        // The expression string is "Valhalla, " followed by the folder path with each backslash
        // written as "$$".
        RoutingExpression rExpr = new RoutingExpression() { FullName = Common.GetLastFolderFromPath(folder), Expression = string.Format("Valhalla, {0}", folder.Replace("\\", "$$")) };
        lb.Items.Add(rExpr);
      }

      List<RoutingExpression> vlhaExprs = Get3rdPartyRouting(Sis, RoutingEngine.Valhalla);
      foreach (RoutingExpression rExpr in vlhaExprs)
      {
        lb.Items.Add(rExpr);
      }

      int exprIndex = lb.FindStringExact(SelectExpression);
      if (exprIndex == -1 && SelectExpression.ToUpper().StartsWith("3RD-PARTY-VALHALLA"))
      {
        exprIndex = lb.FindStringExact(SelectExpression.Substring(9));
      }
      if (exprIndex != -1) lb.SetSelected(exprIndex, true);
    }

    /// <summary>
    /// Get expressions for OSRM and Valhalla that are held in NOLs
    /// </summary>
    public static List<RoutingExpression> Get3rdPartyRouting(Desktop Sis, string Name3rdParty)
    {
      List<RoutingExpression> retval = new List<RoutingExpression>();
      // Accepts only the two engine names and throws for any other, so callers must pass
      // RoutingEngine.OSRM or RoutingEngine.Valhalla.
      if (Name3rdParty == RoutingEngine.Valhalla || Name3rdParty == RoutingEngine.OSRM)
      {
        for (int i = 0; i < Sis.GetNumNol(); i++)
        {
          string keysStr = Sis.GetStr(8, i, "SIS EXTERNAL NOL KEYS");
          if (!string.IsNullOrWhiteSpace(keysStr))
          {
            string nolName = Sis.GetStr(8, i, "SIS EXTERNAL CATALOG NAME");
            string[] keys = keysStr.Split(new char[] { '\t' });
            foreach (string key in keys)
            {
              // Keeps keys that start with the third-party prefix followed by the engine name.
              if (key.StartsWith(string.Format("{0}{1}", ImplicitObjectConstants.THIRD_PARTY, Name3rdParty)))
              {
                DataContainer dataObject = JsonConvert.DeserializeObject<DataContainer>(Sis.GetImplicitNolObject("Routing_Expression", key));
                RoutingExpression rExpr = new RoutingExpression();
                rExpr.Expression = dataObject.DataObject.Value.Expression;
                rExpr.Units = dataObject.DataObject.Value.Units;
                rExpr.Title = dataObject.DataObject.Title;
                // FullName is the part of the key after its first colon. A key with no colon gives
                // IndexOf -1, so Substring(0) keeps the whole key.
                rExpr.FullName = key.Substring(key.IndexOf(ImplicitObjectConstants.COLON) + 1);
                retval.Add(rExpr);
              }
            }
          }
        }
      }
      else
        throw new Exception("Routing engine must be OSRM or Valhalla");
      return retval;
    }

    /// <summary>
    /// Check if a spatial filter exists
    /// </summary>
    public static bool SpatialFilterAvailable(Desktop Sis, string SpatialFilter)
    {
      bool retval = false;
      string[] filters = Sis.NolCatalog(ImplicitObjectConstants.SPATIAL, Convert.ToInt32(false)).Split(new char[] { '\t' });
      // i is the last index of the split catalog, so c runs over every entry. A match must be
      // exact and case-sensitive.
      for (int i = filters.GetUpperBound(0), c = 0; c <= i; c++)
      {
        if (filters[c] == SpatialFilter)
        {
          retval = true;
          break;
        }
      }
      return retval;
    }
  }
}
