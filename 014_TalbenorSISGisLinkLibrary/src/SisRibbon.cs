/*
 * Builds a tree of ribbon controls under ribbon groups, plus a table of named triggers, and
 * reports both to the owning application's callback. Controls are placed with
 * SisRibbonControlCollection, which checks each control's exact type and the depth of its subtree,
 * then links it to its group or parent control. A group's FinalConstruct registers each top-level
 * control with the callback, handing over its OnClick delegate and kind; each control registers
 * its children, then locks its collection and itself. After that, setters guarded by CheckEditable
 * throw, while the remaining setters either report changes through OnPropertyChanged or only store
 * the value. Trigger handlers are grouped per event name; a name is reported when first added if
 * the application is already constructed, and otherwise when FinalConstruct runs.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;

//------------------------------------------------------------------------------
namespace Talbenor.SIS.GisLink.Library
{
  //----------------------------------------------------------------------------
  public sealed class SisRibbonButton : SisRibbonControl
  {
    //--------------------------------------------------------------------------
    public event SisClickHandler Click;

    //--------------------------------------------------------------------------
    public SisRibbonButton()
    {
      // A button's sub-items may only be buttons, labels or separators; CheckType rejects any
      // other exact type with ArgumentException. All three constructors build the same collection,
      // so SubItems is never null for a button.
      m_controls = new SisRibbonControlCollection(this, typeof(SisRibbonButton), typeof(SisRibbonLabel),
        typeof(SisRibbonSeparator));
    }
    //--------------------------------------------------------------------------
    public SisRibbonButton(string strText)
    {
      m_controls = new SisRibbonControlCollection(this, typeof(SisRibbonButton), typeof(SisRibbonLabel),
        typeof(SisRibbonSeparator));
      // Text goes through CheckEditable, which passes here because a new control is never
      // read-only.
      Text = strText;
    }
    //--------------------------------------------------------------------------
    public SisRibbonButton(string strText, SisClickHandler onClick)
    {
      m_controls = new SisRibbonControlCollection(this, typeof(SisRibbonButton), typeof(SisRibbonLabel),
        typeof(SisRibbonSeparator));
      Text = strText;
      // Adding a null handler to an event leaves it unchanged, so a null onClick simply means no
      // Click subscriber.
      Click += onClick;
    }
    //--------------------------------------------------------------------------
    public bool AlwaysLargeImage
    {
      get => m_bAlwaysLargeImage;
      // Setters that call CheckEditable work only until Register has run. After that they throw
      // NotSupportedException, so these values must be set before the group's FinalConstruct.
      set { CheckEditable(); m_bAlwaysLargeImage = value; }
    }
    //--------------------------------------------------------------------------
    public string Class
    {
      get => m_strClass;
      // Class, Filter, Locus and the selection and status limits skip CheckEditable. They stay
      // writable after registration, and each change is reported to the callback with its own
      // EControlChange value. Before the application is constructed the report is skipped.
      set { m_strClass = value; OnPropertyChanged(EControlChange.eClass); }
    }
    //--------------------------------------------------------------------------
    public bool DefaultCommand
    {
      get { return m_bDefaultCommand; }
      set { CheckEditable(); m_bDefaultCommand = value; }
    }
    //--------------------------------------------------------------------------
    public string Description
    {
      get => m_strDescr;
      set { CheckEditable(); m_strDescr = value; }
    }
    //--------------------------------------------------------------------------
    public bool Enabled
    {
      get { return m_bEnabled; }
      // Enabled is neither locked nor reported; the value is only kept on this object.
      set { m_bEnabled = value; }
    }
    //--------------------------------------------------------------------------
    public string Filter
    {
      get => m_strFilter;
      set { m_strFilter = value; OnPropertyChanged(EControlChange.eFilter); }
    }
    //--------------------------------------------------------------------------
    internal override EControl GetControl()
    {
      return EControl.eRibbonButton;
    }
    //--------------------------------------------------------------------------
    public string Help
    {
      get => m_strHelp;
      set { CheckEditable(); m_strHelp = value; }
    }
    //--------------------------------------------------------------------------
    public Icon Icon
    {
      get => m_icon;
      set { CheckEditable(); m_icon = value; }
    }
    //--------------------------------------------------------------------------
    public bool LargeImage
    {
      get => m_bLargeImage;
      set { CheckEditable(); m_bLargeImage = value; }
    }
    //--------------------------------------------------------------------------
    public string Locus
    {
      get => m_strLocus;
      set { m_strLocus = value; OnPropertyChanged(EControlChange.eLocus); }
    }
    //--------------------------------------------------------------------------
    public int MaxSelection
    {
      get { return m_nMaxSelection; }
      set { m_nMaxSelection = value; OnPropertyChanged(EControlChange.eMaxSelection); }
    }
    //--------------------------------------------------------------------------
    public int MinSelection
    {
      get { return m_nMinSelection; }
      set { m_nMinSelection = value; OnPropertyChanged(EControlChange.eMinSelection); }
    }
    //--------------------------------------------------------------------------
    public int MinStatus
    {
      get { return m_nMinStatus; }
      set { m_nMinStatus = value; OnPropertyChanged(EControlChange.eMinStatus); }
    }
    //--------------------------------------------------------------------------
    protected override void OnClick(SisClickArgs inArgs)
    {
      // Reached through the OnClickDelegate that Register passes to the callback. With no
      // subscribers nothing happens.
      if (Click != null)
      {
        Click(this, inArgs);
      }
    }
    //--------------------------------------------------------------------------
    public bool Selected
    {
      get { return m_bSelected; }
      // Like Enabled, Selected is neither locked nor reported.
      set { m_bSelected = value; }
    }
    //--------------------------------------------------------------------------
    public string ShortcutKeys
    {
      get => m_strKeys;
      set { CheckEditable(); m_strKeys = value; }
    }
    //--------------------------------------------------------------------------
    public string ShortcutMenuKeys
    {
      get => m_strMenuKeys;
      set { CheckEditable(); m_strMenuKeys = value; }
    }
    //==========================================================================
    public SisRibbonControlCollection SubItems => m_controls;
    //--------------------------------------------------------------------------
    public string Text
    {
      get { return m_strText; }
      set { CheckEditable(); m_strText = value; }
    }

    //--------------------------------------------------------------------------
    string m_strText = "";
    string m_strHelp = "";
    string m_strDescr = "";
    string m_strClass = "";
    string m_strFilter = "";
    string m_strLocus = "";
    string m_strKeys = "";
    string m_strMenuKeys = "";
    Icon m_icon;
    /// <summary>
    /// Defaults for the reported limits: MaxSelection starts at -1, MinStatus at 2 and MinSelection
    /// at 0.
    /// </summary>
    int m_nMaxSelection = -1;
    int m_nMinStatus = 2;
    int m_nMinSelection = 0;
    bool m_bAlwaysLargeImage = false;
    bool m_bLargeImage = false;
    bool m_bEnabled = true;
    bool m_bSelected = false;
    /// <summary>
    /// DefaultCommand starts true, while the two image flags start false.
    /// </summary>
    bool m_bDefaultCommand = true;
  }

  //----------------------------------------------------------------------------
  public sealed class SisRibbonCheckBox : SisRibbonControl
  {
    //--------------------------------------------------------------------------
    public event EventHandler CheckedChanged;
    /// <summary>
    /// Click is raised after Checked has already been toggled; see OnClick.
    /// </summary>
    public event SisClickHandler Click;

    //--------------------------------------------------------------------------
    public SisRibbonCheckBox()
    {
    }
    //--------------------------------------------------------------------------
    public SisRibbonCheckBox(string strText)
    {
      // A check box builds no child collection, so m_controls stays null. CheckInsert_GetMaxDepth
      // counts it as depth 1, and Register has no children to visit.
      Text = strText;
    }
    //--------------------------------------------------------------------------
    public SisRibbonCheckBox(string strText, SisClickHandler onClick)
    {
      Text = strText;
      Click += onClick;
    }
    //--------------------------------------------------------------------------
    public bool Checked
    {
      get { return m_bChecked; }
      // CheckedChanged fires only when the value actually changes, so setting the same value twice
      // raises it once. Checked skips CheckEditable, so it can still be toggled after
      // registration.
      set { if (m_bChecked != value) { m_bChecked = value; OnCheckedChanged(); } }
    }
    //--------------------------------------------------------------------------
    public string Class
    {
      get => m_strClass;
      set { m_strClass = value; OnPropertyChanged(EControlChange.eClass); }
    }
    //--------------------------------------------------------------------------
    public string Description
    {
      get => m_strDescr;
      set { CheckEditable(); m_strDescr = value; }
    }
    //--------------------------------------------------------------------------
    public bool Enabled
    {
      get { return m_bEnabled; }
      set { m_bEnabled = value; }
    }
    //--------------------------------------------------------------------------
    public string Filter
    {
      get => m_strFilter;
      set { m_strFilter = value; OnPropertyChanged(EControlChange.eFilter); }
    }
    //--------------------------------------------------------------------------
    internal override EControl GetControl()
    {
      return EControl.eRibbonCheckBox;
    }
    //--------------------------------------------------------------------------
    public string Help
    {
      get => m_strHelp;
      set { CheckEditable(); m_strHelp = value; }
    }
    //--------------------------------------------------------------------------
    public string Locus
    {
      get => m_strLocus;
      set { m_strLocus = value; OnPropertyChanged(EControlChange.eLocus); }
    }
    //--------------------------------------------------------------------------
    public int MaxSelection
    {
      get { return m_nMaxSelection; }
      set { m_nMaxSelection = value; OnPropertyChanged(EControlChange.eMaxSelection); }
    }
    //--------------------------------------------------------------------------
    public int MinSelection
    {
      get { return m_nMinSelection; }
      set { m_nMinSelection = value; OnPropertyChanged(EControlChange.eMinSelection); }
    }
    //--------------------------------------------------------------------------
    public int MinStatus
    {
      get { return m_nMinStatus; }
      set { m_nMinStatus = value; OnPropertyChanged(EControlChange.eMinStatus); }
    }
    //--------------------------------------------------------------------------
    void OnCheckedChanged()
    {
      if (CheckedChanged != null)
      {
        // Each raise gets a fresh EventArgs, with this check box as the sender.
        CheckedChanged(this, new EventArgs());
      }
    }
    //--------------------------------------------------------------------------
    protected override void OnClick(SisClickArgs inArgs)
    {
      // The state flips before Click handlers run, so they see the new value. For example, an
      // unchecked box becomes checked, CheckedChanged fires, and then Click fires.
      Checked = !Checked;
      if (Click != null)
      {
        Click(this, inArgs);
      }
    }
    //--------------------------------------------------------------------------
    public string ShortcutKeys
    {
      get => m_strKeys;
      set { CheckEditable(); m_strKeys = value; }
    }
    //--------------------------------------------------------------------------
    public string Text
    {
      get { return m_strText; }
      set { CheckEditable(); m_strText = value; }
    }

    //--------------------------------------------------------------------------
    string m_strText = "";
    string m_strHelp = "";
    string m_strDescr = "";
    string m_strClass = "";
    string m_strFilter = "";
    string m_strLocus = "";
    string m_strKeys = "";
    int m_nMaxSelection = -1;
    int m_nMinStatus = 2;
    int m_nMinSelection = 0;
    bool m_bChecked = false;
    bool m_bEnabled = true;
  }

  //----------------------------------------------------------------------------
  public abstract class SisRibbonControl : ISisUIControl
  {
    //--------------------------------------------------------------------------
    abstract internal EControl GetControl();
    //--------------------------------------------------------------------------
    protected void CheckEditable()
    {
      // m_bReadOnly is set only at the end of Register, so this throws only for a registered
      // control.
      if (m_bReadOnly)
      {
        throw new System.NotSupportedException("Property is read-only");
      }
    }
    //--------------------------------------------------------------------------
    public SisApplication GetApplication()
    {
      // The application is reached through the owning ribbon group. A control not yet inserted
      // anywhere yields null.
      SisRibbonGroup pRibbonGroup = RibbonGroup;
      if (pRibbonGroup != null)
      {
        return pRibbonGroup.GetApplication();
      }
      return null;
    }
    //--------------------------------------------------------------------------
    public UInt32 ID
    {
      get { return m_id; }
      set { CheckEditable(); m_id = value; }
    }
    //--------------------------------------------------------------------------
    virtual protected void OnClick(SisClickArgs inArgs)
    {
    }
    //--------------------------------------------------------------------------
    internal void OnPropertyChanged(EControlChange inControlChange)
    {
      SisApplication pApplication = GetApplication();
      SisCallback pCallback = (pApplication == null) ? null : pApplication.GetCallback();
      // A control with no application has a null callback and reports nothing. One whose
      // application exists but is not yet constructed returns here, so changes made before
      // construction are not reported.
      if (pApplication != null && !pApplication.IsConstructed)
      {
        return;
      }
      if (pCallback != null)
      {
        pCallback.OnControlModified(this, inControlChange);
      }
    }
    //--------------------------------------------------------------------------
    public SisRibbonControl ParentControl => m_parent;
    //--------------------------------------------------------------------------
    internal virtual void Register()
    {
      SisApplication pApplication = GetApplication();
      SisCallback pCallback = (pApplication == null) ? null : pApplication.GetCallback();
      // Register demands an application that is constructed and has a callback, and throws
      // otherwise. FinalConstruct must therefore run only after the application reports
      // IsConstructed.
      if (pCallback == null || pApplication == null || !pApplication.IsConstructed)
      {
        throw new Exception("Unable to register ribbon control correctly.");
      }
      // The parent is announced before its children, so the callback always sees a control before
      // its sub-items. The delegate wraps the virtual OnClick, so each subclass's override is what
      // runs.
      pCallback.OnControlAdded(this, new OnClickDelegate(OnClick), GetControl());
      if (m_controls != null)
      {
        foreach (SisRibbonControl pControl in m_controls)
        {
          pControl.Register();
        }
        // The child collection is locked only after every child has registered. This control is
        // then locked too, so neither its children nor its guarded properties can change
        // afterwards.
        m_controls.MakeReadOnly();
      }
      m_bReadOnly = true;
    }
    //--------------------------------------------------------------------------
    public SisRibbonGroup RibbonGroup
    {
      get
      {
        // Insert copies the collection's m_group, which is set only for a group's own collection,
        // so only top-level controls and the launch button have m_group. Nested controls walk up
        // m_parent instead. For example, a button inside a control group has a null m_group, and
        // its parent's m_group is the ribbon group.
        if (m_group != null)
        {
          return m_group;
        }
        if (m_parent != null)
        {
          return m_parent.RibbonGroup;
        }
        return null;
      }
    }
    //--------------------------------------------------------------------------
    public object Tag
    {
      // Tag is free caller data: it is not locked and not reported.
      get { return m_tag; }
      set { m_tag = value; }
    }
    //--------------------------------------------------------------------------
    public bool Visible
    {
      get { return m_bVisible; }
      // Visible is locked at registration like the other CheckEditable setters.
      set { CheckEditable(); m_bVisible = value; }
    }

    //==========================================================================
    internal SisRibbonControlCollection m_controls;
    /// <summary>
    /// Set by Insert from the owning collection, or by SisRibbonGroup.LaunchButton. Each collection
    /// has either a group or a control, so at most one of m_group and m_parent is non-null.
    /// </summary>
    internal SisRibbonGroup m_group;
    internal SisRibbonControl m_parent;

    //--------------------------------------------------------------------------
    object m_tag;
    UInt32 m_id;
    /// <summary>
    /// Set once by Register; the code here never clears it.
    /// </summary>
    bool m_bReadOnly = false;
    bool m_bVisible = true;
  }

  //----------------------------------------------------------------------------
  public sealed class SisRibbonControlCollection : IList
  {
    //--------------------------------------------------------------------------
    ArrayList m_arItems = new ArrayList();
    /// <summary>
    /// The exact runtime types allowed as members. CheckType compares GetType() by equality, so a
    /// derived type would not match.
    /// </summary>
    ArrayList m_arTypes;
    /// <summary>
    /// Each constructor sets exactly one of m_group and m_control. That choice decides whether
    /// members are linked to a group or to a parent control, and which depth limit CheckInsert
    /// applies.
    /// </summary>
    SisRibbonGroup m_group;
    SisRibbonControl m_control;

    //--------------------------------------------------------------------------
    internal SisRibbonControlCollection(SisRibbonGroup inGroup, params Type[] inArTypes)
    {
      m_arTypes = new ArrayList(inArTypes);
      m_group = inGroup;
    }
    //--------------------------------------------------------------------------
    internal SisRibbonControlCollection(SisRibbonControl inControl, params Type[] inArTypes)
    {
      m_arTypes = new ArrayList(inArTypes);
      m_control = inControl;
    }
    //--------------------------------------------------------------------------
    int System.Collections.IList.Add(object value)
    {
      // A non-null object that is not a SisRibbonControl fails this cast with
      // InvalidCastException. A null passes the cast, and Insert then rejects it.
      return Add((SisRibbonControl)value);
    }
    //--------------------------------------------------------------------------
    public int Add(SisRibbonControl value)
    {
      // Add appends at the current Count and returns that position.
      int nIndex = m_arItems.Count;
      Insert(nIndex, value);
      return nIndex;
    }
    //--------------------------------------------------------------------------
    public int Add(int index, SisRibbonControl item)
    {
      // This Add overload is an insert at the given index, not an append.
      Insert(index, item);
      return index;
    }
    //--------------------------------------------------------------------------
    public void AddRange(SisRibbonControl[] items)
    {
      // Items are added one by one, so a failure part-way leaves the earlier items in the
      // collection.
      foreach (SisRibbonControl pControl in items)
      {
        Add(pControl);
      }
    }
    //--------------------------------------------------------------------------
    void CheckInsert(SisRibbonControl inControl)
    {
      // nMax is the deepest subtree the collection accepts: 2 for a group's collection, 1 for a
      // control group or a top-level button, and 0 for a button nested inside another button.
      // Because any control counts as at least depth 1, a nested button can take no sub-items at
      // all.
      int nMax = 2;
      if (m_control is SisRibbonButton)
      {
        if (m_control.m_parent is SisRibbonButton)
        {
          nMax = 0;
        }
        else
        {
          nMax = 1;
        }
      }
      else if (m_control is SisRibbonControlGroup)
      {
        nMax = 1;
      }

      // Example: a button holding one label has depth 2. A group accepts it (2 ≤ 2), but another
      // button's SubItems rejects it (2 > 1).
      if (CheckInsert_GetMaxDepth(inControl) > nMax)
      {
        throw new InvalidOperationException("Ribbon control cannot be inserted as the resulting hierarchy would be too deep.");
      }
    }
    //--------------------------------------------------------------------------
    static int CheckInsert_GetMaxDepth(SisRibbonControl inControl)
    {
      // Depth counts levels: null is 0, a control with no collection is 1, and a control with an
      // empty collection is also 1 (0 + 1). Each level of children adds 1 to the deepest child.
      int nMax = 0;
      if (inControl == null)
      {
        return 0;
      }
      SisRibbonControlCollection pControls = inControl.m_controls;
      if (pControls == null)
      {
        return 1;
      }
      foreach (SisRibbonControl pControl in pControls)
      {
        int nMaxChild = CheckInsert_GetMaxDepth(pControl);
        if (nMaxChild > nMax)
        {
          nMax = nMaxChild;
        }
      }
      return nMax + 1;
    }
    //--------------------------------------------------------------------------
    void CheckType(SisRibbonControl ctrl)
    {
      // A null control passes here, but Insert has already rejected null.
      if (ctrl != null && m_arTypes != null && !m_arTypes.Contains(ctrl.GetType()))
      {
        throw new ArgumentException("Controls of this type cannot be part of this collection.");
      }
    }
    //--------------------------------------------------------------------------
    public void Clear()
    {
      // Removing from the end keeps the remaining indices valid, and each RemoveAt clears that
      // control's links. Once locked, the first RemoveAt throws.
      for (int i = m_arItems.Count - 1; i >= 0; i--)
      {
        RemoveAt(i);
      }
    }
    //--------------------------------------------------------------------------
    bool System.Collections.IList.Contains(object value)
    {
      return Contains((SisRibbonControl)value);
    }
    //--------------------------------------------------------------------------
    public bool Contains(SisRibbonControl value)
    {
      // ArrayList.Contains uses Equals, which these classes do not override, so membership is by
      // reference.
      return m_arItems.Contains(value);
    }
    //--------------------------------------------------------------------------
    public void CopyTo(Array array, int index)
    {
      m_arItems.CopyTo(array, index);
    }
    //--------------------------------------------------------------------------
    public int Count
    {
      get { return m_arItems.Count; }
    }
    //--------------------------------------------------------------------------
    SisApplication GetApplication()
    {
      if (m_group != null)
      {
        return m_group.GetApplication();
      }
      if (m_control != null)
      {
        return m_control.GetApplication();
      }
      return null;
    }
    //--------------------------------------------------------------------------
    public IEnumerator GetEnumerator()
    {
      // This enumerates the underlying ArrayList, so adding or removing items during a foreach
      // throws InvalidOperationException.
      return m_arItems.GetEnumerator();
    }
    //--------------------------------------------------------------------------
    int System.Collections.IList.IndexOf(object value)
    {
      return IndexOf((SisRibbonControl)value);
    }
    //--------------------------------------------------------------------------
    public int IndexOf(SisRibbonControl value)
    {
      return m_arItems.IndexOf(value);
    }
    //--------------------------------------------------------------------------
    void System.Collections.IList.Insert(int index, object value)
    {
      Insert(index, (SisRibbonControl)value);
    }
    //--------------------------------------------------------------------------
    public void Insert(int index, SisRibbonControl value)
    {
      if (value == null)
      {
        throw new ArgumentNullException("value");
      }
      // A control belongs to at most one collection or launch slot. It must be removed from its
      // current owner before being inserted elsewhere.
      if (value.m_group != null || value.m_parent != null)
      {
        throw new ArgumentException("SisRibbonControl already part of a group", "value");
      }
      // Depth is checked before type, then the list insert runs. Any of these can throw before the
      // links below are set, so a failed insert leaves the control unowned.
      CheckInsert(value);
      CheckType(value);
      m_arItems.Insert(index, value);
      // The links are set only after the list insert succeeds. This includes the case where an
      // out-of-range index makes ArrayList throw.
      value.m_group = m_group;
      value.m_parent = m_control;
    }
    //--------------------------------------------------------------------------
    public bool IsFixedSize
    {
      get { return m_arItems.IsFixedSize; }
    }
    //--------------------------------------------------------------------------
    public bool IsReadOnly
    {
      // Reads true once MakeReadOnly has swapped in the wrapper, and SisRibbonGroup.CheckEditable
      // relies on this.
      get { return m_arItems.IsReadOnly; }
    }
    //--------------------------------------------------------------------------
    public bool IsSynchronized
    {
      get { return m_arItems.IsSynchronized; }
    }
    //--------------------------------------------------------------------------
    internal void MakeReadOnly()
    {
      // The read-only wrapper makes later Insert and RemoveAt throw NotSupportedException. The
      // throw comes after the type and depth checks but before any link changes.
      m_arItems = ArrayList.ReadOnly(m_arItems);
    }
    //--------------------------------------------------------------------------
    void System.Collections.IList.Remove(object value)
    {
      Remove((SisRibbonControl)value);
    }
    //--------------------------------------------------------------------------
    public void Remove(SisRibbonControl value)
    {
      // A control that is not a member gives -1, and reading index -1 throws
      // ArgumentOutOfRangeException.
      int nIndex = m_arItems.IndexOf(value);
      RemoveAt(nIndex);
    }
    //--------------------------------------------------------------------------
    public void RemoveAt(int index)
    {
      // The item is read before removal so its group and parent links can be cleared afterwards.
      SisRibbonControl pControl = this[index];
      m_arItems.RemoveAt(index);
      pControl.m_group = null;
      pControl.m_parent = null;
    }
    //--------------------------------------------------------------------------
    public object SyncRoot
    {
      get { return m_arItems.SyncRoot; }
    }
    //--------------------------------------------------------------------------
    object System.Collections.IList.this[int index]
    {
      get { return this[index]; }
      set
      {
        SisRibbonControl tmp = (SisRibbonControl)value;
        this[index] = tmp;
      }
    }

    //--------------------------------------------------------------------------
    public SisRibbonControl this[int index]
    {
      get { return (SisRibbonControl)m_arItems[index]; }
      set
      {
        if (value == null)
        {
          throw new ArgumentNullException("value");
        }
        // The type is checked before the old item is removed, so a wrong type leaves the slot
        // unchanged. If Insert then throws, for example because the new control is already owned,
        // the old item stays removed.
        CheckType(value);
        RemoveAt(index);
        Insert(index, value);
      }
    }
  }

  //----------------------------------------------------------------------------
  public sealed class SisRibbonControlGroup : SisRibbonControl
  {
    //--------------------------------------------------------------------------
    public SisRibbonControlGroup()
    {
      // Only buttons and separators are allowed here, and CheckInsert caps depth at 1. A button
      // with an empty SubItems fits, but one holding a sub-item has depth 2 and is rejected.
      m_controls = new SisRibbonControlCollection(this, typeof(SisRibbonButton), typeof(SisRibbonSeparator));
    }
    //--------------------------------------------------------------------------
    internal override EControl GetControl()
    {
      return EControl.eRibbonControlGroup;
    }
    //--------------------------------------------------------------------------
    public SisRibbonControlCollection Controls => m_controls;
  }

  //----------------------------------------------------------------------------
  public sealed class SisRibbonGroup
  {
    //--------------------------------------------------------------------------
    internal SisRibbonGroup(SisApplication inApplication)
    {
      // Top-level members may be buttons, control groups, check boxes, labels or separators. A
      // launch button is not a member; it is attached through LaunchButton.
      m_pApplication = inApplication;
      m_controls = new SisRibbonControlCollection(this, typeof(SisRibbonButton),
        typeof(SisRibbonControlGroup), typeof(SisRibbonCheckBox), typeof(SisRibbonLabel),
        typeof(SisRibbonSeparator));
    }
    //--------------------------------------------------------------------------
    void CheckEditable()
    {
      // The group counts as locked once its collection has been made read-only, which
      // FinalConstruct does.
      if (m_controls.IsReadOnly)
      {
        throw new System.NotSupportedException("Property is read-only");
      }
    }
    //--------------------------------------------------------------------------
    public bool CenterColumnsVertically
    {
      get { return m_bCenterColumnsVert; }
      set { CheckEditable(); m_bCenterColumnsVert = value; }
    }
    //--------------------------------------------------------------------------
    public SisRibbonControlCollection Controls => m_controls;
    //--------------------------------------------------------------------------
    internal void FinalConstruct()
    {
      // Each Register call recurses into children and throws unless the application is constructed
      // with a callback. The collection is locked only after all members have registered, and the
      // launch button registers last.
      foreach (SisRibbonControl pControl in Controls)
      {
        pControl.Register();
      }
      m_controls.MakeReadOnly();
      if (m_launch != null)
      {
        m_launch.Register();
      }
    }
    //--------------------------------------------------------------------------
    public SisApplication GetApplication()
    {
      return m_pApplication;
    }
    //--------------------------------------------------------------------------
    public Icon Icon
    {
      get => m_icon;
      set { CheckEditable(); m_icon = value; }
    }
    //--------------------------------------------------------------------------
    public SisRibbonLaunchButton LaunchButton
    {
      get { return m_launch; }
      set
      {
        CheckEditable();
        // Assigning the button already attached is a no-op, even though CheckEditable has already
        // run.
        if (m_launch == value)
        {
          return;
        }
        if (value != null)
        {
          // The new button is checked before the old one is detached, so a rejected assignment
          // keeps the current launch button.
          if (value.m_group != null || value.m_parent != null)
          {
            throw new ArgumentException("SisRibbonControl already part of a group", "value");
          }
        }
        if (m_launch != null)
        {
          m_launch.m_group = null;
          m_launch.m_parent = null;
          m_launch = null;
        }
        if (value != null)
        {
          // Setting m_group lets GetApplication and OnPropertyChanged reach the application
          // through this group.
          value.m_group = this;
          value.m_parent = null;
          m_launch = value;
        }
      }
    }
    //--------------------------------------------------------------------------
    public string Text
    {
      get { return m_strText; }
      set { CheckEditable(); m_strText = value; }
    }

    //--------------------------------------------------------------------------
    SisRibbonControlCollection m_controls;
    SisRibbonLaunchButton m_launch;
    SisApplication m_pApplication;
    bool m_bCenterColumnsVert = false;
    string m_strText = "";
    Icon m_icon;
  }

  //----------------------------------------------------------------------------
  public sealed class SisRibbonLabel : SisRibbonControl
  {
    //--------------------------------------------------------------------------
    public SisRibbonLabel()
    {
    }
    //--------------------------------------------------------------------------
    public SisRibbonLabel(string strText)
    {
      // Like a check box, a label has no child collection and counts as depth 1.
      Text = strText;
    }
    //--------------------------------------------------------------------------
    public string Description
    {
      get => m_strDescr;
      set { CheckEditable(); m_strDescr = value; }
    }
    //--------------------------------------------------------------------------
    internal override EControl GetControl()
    {
      return EControl.eRibbonLabel;
    }
    //--------------------------------------------------------------------------
    public string Help
    {
      get => m_strHelp;
      set { CheckEditable(); m_strHelp = value; }
    }
    //--------------------------------------------------------------------------
    public string Text
    {
      get { return m_strText; }
      set { CheckEditable(); m_strText = value; }
    }

    //--------------------------------------------------------------------------
    string m_strText = "";
    string m_strHelp = "";
    string m_strDescr = "";
  }

  //----------------------------------------------------------------------------
  public sealed class SisRibbonLaunchButton : SisRibbonControl
  {
    //--------------------------------------------------------------------------
    public event SisClickHandler Click;

    //--------------------------------------------------------------------------
    public SisRibbonLaunchButton()
    {
    }
    //--------------------------------------------------------------------------
    public SisRibbonLaunchButton(SisClickHandler onClick)
    {
      // Launch buttons have no text, and their only owner is SisRibbonGroup.LaunchButton.
      Click += onClick;
    }
    //--------------------------------------------------------------------------
    public string Description
    {
      get => m_strDescr;
      set { CheckEditable(); m_strDescr = value; }
    }
    //--------------------------------------------------------------------------
    public bool Enabled
    {
      get { return m_bEnabled; }
      set { m_bEnabled = value; }
    }
    //--------------------------------------------------------------------------
    internal override EControl GetControl()
    {
      return EControl.eRibbonLaunchButton;
    }
    //--------------------------------------------------------------------------
    public string Help
    {
      get => m_strHelp;
      set { CheckEditable(); m_strHelp = value; }
    }
    //--------------------------------------------------------------------------
    public Icon Icon
    {
      get => m_icon;
      set { CheckEditable(); m_icon = value; }
    }
    //--------------------------------------------------------------------------
    protected override void OnClick(SisClickArgs inArgs)
    {
      if (Click != null)
      {
        // Runs through the OnClickDelegate that Register gives the callback, just as for buttons.
        Click(this, inArgs);
      }
    }
    //--------------------------------------------------------------------------
    public string ShortcutKeys
    {
      get => m_strKeys;
      set { CheckEditable(); m_strKeys = value; }
    }

    //--------------------------------------------------------------------------
    string m_strHelp = "";
    string m_strDescr = "";
    string m_strKeys = "";
    Icon m_icon;
    bool m_bEnabled = true;
  }

  //----------------------------------------------------------------------------
  public sealed class SisRibbonSeparator : SisRibbonControl
  {
    //--------------------------------------------------------------------------
    public SisRibbonSeparator()
    {
    }
    //--------------------------------------------------------------------------
    internal override EControl GetControl()
    {
      // A separator adds nothing to the base class apart from its kind, and has no children.
      return EControl.eRibbonSeparator;
    }
  }

  //----------------------------------------------------------------------------
  public sealed class SisTriggerArgs : SisClickArgs
  {
    //--------------------------------------------------------------------------
    public SisTriggerArgs(
      SisProduct inProduct,
      System.Windows.Forms.IWin32Window inWindow,
      string inTrigger)
    : base(inProduct, inWindow, null)
    {
      // The base receives null as its third argument. This object keeps only the trigger name.
      m_strTrigger = inTrigger;
    }
    //--------------------------------------------------------------------------
    public string Trigger => m_strTrigger;

    //--------------------------------------------------------------------------
    string m_strTrigger;
  }

  //----------------------------------------------------------------------------
  sealed class SisTriggerCollection
  {
    //--------------------------------------------------------------------------
    public SisTriggerCollection(SisApplication inApplication)
    {
      m_pApplication = inApplication;
    }
    //--------------------------------------------------------------------------
    public void AddTrigger(string inEvent, SisTriggerHandler inHandler)
    {
      // Null and empty event names are both rejected with ArgumentNullException.
      if (inEvent == null || inEvent.Length == 0)
      {
        throw new ArgumentNullException("inEvent");
      }
      if (inHandler == null)
      {
        throw new ArgumentNullException("inHandler");
      }
      SisTrigger pTrigger;
      // Each event name has one SisTrigger whose event holds every handler added for that name.
      if (m_triggers.ContainsKey(inEvent))
      {
        pTrigger = m_triggers[inEvent];
      }
      else
      {
        pTrigger = new SisTrigger();
        m_triggers[inEvent] = pTrigger;
        // The callback hears of a name only when its first handler is added. Names added before
        // construction are reported in one pass by FinalConstruct.
        if (m_pApplication.IsConstructed)
        {
          // The delegate is bound to this SisTrigger's FireTrigger, so one call from the callback
          // reaches every handler for the name.
          m_pApplication.GetCallback().OnTriggerAdded(inEvent, new FireTriggerDelegate(pTrigger.FireTrigger));
        }
      }
      pTrigger.OnTrigger += inHandler;
    }
    //--------------------------------------------------------------------------
    internal void FinalConstruct()
    {
      // Reports every name collected so far. Names added after construction are reported by
      // AddTrigger itself.
      SisCallback pCallback = m_pApplication.GetCallback();
      foreach (string strEvent in m_triggers.Keys)
      {
        SisTrigger pTrigger = m_triggers[strEvent];
        pCallback.OnTriggerAdded(strEvent, new FireTriggerDelegate(pTrigger.FireTrigger));
      }
    }
    //--------------------------------------------------------------------------
    public void RemoveTrigger(string inEvent, SisTriggerHandler inHandler)
    {
      if (inEvent == null || inEvent.Length == 0)
      {
        throw new ArgumentNullException("inEvent");
      }
      if (inHandler == null)
      {
        throw new ArgumentNullException("inHandler");
      }
      // An unknown event name is ignored.
      if (m_triggers.ContainsKey(inEvent))
      {
        SisTrigger pTrigger = m_triggers[inEvent];
        // Removing a handler that was never added leaves the event unchanged.
        pTrigger.OnTrigger -= inHandler;
        // When the last handler is gone, the entry is dropped and removal is reported. A later
        // AddTrigger for the name creates a new SisTrigger and reports it again.
        if (pTrigger.IsEmpty)
        {
          m_triggers.Remove(inEvent);
          if (m_pApplication.IsConstructed)
          {
            m_pApplication.GetCallback().OnTriggerRemoved(inEvent);
          }
        }
      }
    }

    //--------------------------------------------------------------------------
    delegate void FireTriggerDelegate(SisTriggerArgs inTriggerArgs);

    //--------------------------------------------------------------------------
    sealed class SisTrigger
    {
      //------------------------------------------------------------------------
      public event SisTriggerHandler OnTrigger;

      //------------------------------------------------------------------------
      public void FireTrigger(SisTriggerArgs inTriggerArgs)
      {
        if (OnTrigger != null)
        {
          // Handlers receive the SisTrigger itself as the sender, not the application or the
          // collection.
          OnTrigger(this, inTriggerArgs);
        }
      }

      /// <summary>
      /// True when no handler remains; RemoveTrigger uses this to drop the entry.
      /// </summary>
      public bool IsEmpty { get => OnTrigger == null; }
    }

    //--------------------------------------------------------------------------
    Dictionary<string, SisTrigger> m_triggers = new Dictionary<string, SisTrigger>();
    SisApplication m_pApplication;
  }

  //----------------------------------------------------------------------------
  enum ECallback
  {
    eCallbackExecute,
    eCallbackGetArg,
    eCallbackRelease,
    eCallbackRequest,
    eCallbackTakeover,
    eCallbackControlAdded,
    eCallbackControlModified,
    eCallbackControlRemoved,
    eCallbackTriggerAdded,
    eCallbackTriggerRemoved,
    eCallbackSetFgWnd,
  }

  //----------------------------------------------------------------------------
  enum EControl
  {
    eContextMenuItem,
    /// <summary>
    /// Each GetControl override returns one of these to identify the control's kind to the
    /// callback.
    /// </summary>
    eRibbonButton,
    eRibbonCheckBox,
    eRibbonControlGroup,
    eRibbonLabel,
    eRibbonLaunchButton,
    eRibbonSeparator,
  }

  //----------------------------------------------------------------------------
  enum EControlChange
  {
    /// <summary>
    /// The shown setters report eClass, eFilter, eLocus, eMaxSelection, eMinSelection and
    /// eMinStatus.
    /// </summary>
    eClass,
    eFilter,
    eHelp,
    eImage,
    eLocus,
    eMaxSelection,
    eMinSelection,
    eMinStatus,
    eText,
  }

  //----------------------------------------------------------------------------
  enum EProduct
  {
    eProductNoGisLink,
    eProductDesktop,
    /// <summary>
    /// From here on the values are fixed explicitly, so 2, 3 and 8 have no name.
    /// </summary>
    eProductOcxUnlic = 4,
    eProductOcxViewer = 5,
    eProductOcxManager = 6,
    eProductOcxModeller = 7,
    eProductIModeller = 9
  }

  //----------------------------------------------------------------------------
  enum EReleaseMode
  {
    eReleaseModeNormal,
    eReleaseModeNA,
    eReleaseModeReActivateAfterModeEnd
  }

  //----------------------------------------------------------------------------
  enum EMsgArg
  {
    /// <summary>
    /// 0 to 2 end GetPos/GetPosEx: no more arguments (0), or the operation cannot continue.
    /// </summary>
    eMsgArgEof = 0,
    /// <summary>
    /// The first value above the 0-to-2 range that ends GetPos/GetPosEx.
    /// </summary>
    eMsgArgPos = 3
  }

  //----------------------------------------------------------------------------
  enum EObjectType
  {
    eObjectTypeMap = 2
  }
}
