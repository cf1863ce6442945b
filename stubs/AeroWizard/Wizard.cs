// Stand-in for the AeroWizard wizard controls, which the package registry here does not serve.
// A small working WinForms wizard with only the members that parts 001, 008, 010, 012, 013, 023,
// 026, 028, 029 and 031 call. The WizardControl fills its form: a header (title icon, Title, the
// page's Text), the current page, and a footer with the page's help link and the Back, Next/Finish
// and Cancel buttons.
//   Next commits the page (Commit; its Cancel keeps the page), then enters the page's NextPage or
//   the next one in Pages; on a finish page (IsFinishPage, or the last page) it raises Finished.
//   Back raises Rollback on the page and returns to the page it was entered from.
//   Initialize fires each time a page is entered, forwards or back (its Cancel returns to the page
//   it came from); the first page is entered when the form has loaded, or by the first NextPage
//   call if that comes sooner. NextPage and PreviousPage may be called from inside these events.
//   Cancel raises Cancelling, then Rollback on the page and closes the form, unless Cancelling is
//   cancelled or the click came while a wizard event was still running (a DoEvents loop in it).
//   A page's AllowNext, AllowBack and AllowCancel enable the buttons; ShowCancel hides Cancel.
//   Unless SuppressParentFormCaptionSync is set, the form's caption follows Title.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace AeroWizard
{
    public class WizardPageInitEventArgs : EventArgs
    {
        public WizardPageInitEventArgs(WizardPage previousPage)
        {
            PreviousPage = previousPage;
        }

        /// <summary>The page the wizard came from; null when the wizard opens.</summary>
        public WizardPage PreviousPage { get; }

        public bool Cancel { get; set; }
    }

    public class WizardPageConfirmEventArgs : EventArgs
    {
        public bool Cancel { get; set; }
    }

    public class WizardPageCollection : Collection<WizardPage>
    {
        private readonly WizardControl _owner;

        internal WizardPageCollection(WizardControl owner)
        {
            _owner = owner;
        }

        protected override void InsertItem(int index, WizardPage item)
        {
            base.InsertItem(index, item);
            _owner.Attach(item);
        }
    }

    /// <summary>A page of the wizard: a container for its controls.</summary>
    public class WizardPage : Panel
    {
        private bool _allowNext = true, _allowBack = true, _allowCancel = true, _isFinishPage, _showCancel = true;
        private string _helpText;
        internal WizardControl Owner;

        public WizardPage()
        {
            Dock = DockStyle.Fill;
        }

        public event EventHandler<WizardPageInitEventArgs> Initialize;
        public event EventHandler<WizardPageConfirmEventArgs> Commit;
        public event EventHandler<WizardPageConfirmEventArgs> Rollback;
        public event EventHandler HelpClicked;

        public bool AllowNext { get => _allowNext; set { _allowNext = value; Changed(); } }
        public bool AllowBack { get => _allowBack; set { _allowBack = value; Changed(); } }
        public bool AllowCancel { get => _allowCancel; set { _allowCancel = value; Changed(); } }
        public bool ShowCancel { get => _showCancel; set { _showCancel = value; Changed(); } }
        public bool IsFinishPage { get => _isFinishPage; set { _isFinishPage = value; Changed(); } }
        public string HelpText { get => _helpText; set { _helpText = value; Changed(); } }

        /// <summary>The page entered on Next in place of the next one in Pages.</summary>
        public WizardPage NextPage { get; set; }

        public override string Text { get => base.Text; set { base.Text = value; Changed(); } }

        private void Changed()
        {
            if (Owner != null && Owner.SelectedPage == this) Owner.UpdateChrome();
        }

        internal void OnInitialize(WizardPageInitEventArgs e) => Initialize?.Invoke(this, e);
        internal void OnCommit(WizardPageConfirmEventArgs e) => Commit?.Invoke(this, e);
        internal void OnRollback(WizardPageConfirmEventArgs e) => Rollback?.Invoke(this, e);
        internal void OnHelpClicked() => HelpClicked?.Invoke(this, EventArgs.Empty);
    }

    /// <summary>The wizard: holds the pages and moves between them.</summary>
    public class WizardControl : Control, ISupportInitialize
    {
        private readonly Panel _body = new Panel { Dock = DockStyle.Fill };
        private readonly PictureBox _icon = new PictureBox { Location = new Point(10, 10), Size = new Size(32, 32), SizeMode = PictureBoxSizeMode.Zoom, Visible = false };
        private readonly Label _title = new Label { Location = new Point(50, 8), AutoSize = true };
        private readonly Label _pageText = new Label { Location = new Point(50, 32), AutoSize = true };
        private readonly LinkLabel _help = new LinkLabel { Location = new Point(10, 14), AutoSize = true };
        private readonly Button _back = new Button { Text = "< Back", Size = new Size(80, 26) };
        private readonly Button _next = new Button { Size = new Size(80, 26) };
        private readonly Button _cancel = new Button { Size = new Size(80, 26) };
        private readonly Stack<WizardPage> _history = new Stack<WizardPage>();
        private WizardPage _selected;
        private string _titleText, _finishText = "Finish", _cancelText = "Cancel";
        private Icon _titleIcon;
        private bool _suppressCaptionSync, _initializing;
        private int _running;
        private Form _form;

        public WizardControl()
        {
            Pages = new WizardPageCollection(this);
            Dock = DockStyle.Fill;
            _title.Font = new Font(Font.FontFamily, 12f, FontStyle.Bold);
            var header = new Panel { Dock = DockStyle.Top, Height = 56, BackColor = Color.White };
            header.Controls.AddRange(new Control[] { _icon, _title, _pageText });
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Right, FlowDirection = FlowDirection.RightToLeft, AutoSize = true, Padding = new Padding(4, 6, 4, 0) };
            buttons.Controls.AddRange(new Control[] { _cancel, _next, _back });
            var footer = new Panel { Dock = DockStyle.Bottom, Height = 44 };
            footer.Controls.AddRange(new Control[] { buttons, _help });
            // The body sits in two frames, so a page's fifth ancestor is the form that holds the
            // wizard (page, body, frames, wizard, form), where 031's introduction page reads its width.
            var inner = new Panel { Dock = DockStyle.Fill };
            inner.Controls.Add(_body);
            var frame = new Panel { Dock = DockStyle.Fill };
            frame.Controls.Add(inner);
            Controls.AddRange(new Control[] { frame, header, footer });
            _back.Click += (s, e) => PreviousPage();
            _next.Click += (s, e) => NextPage();
            _cancel.Click += (s, e) => Cancel();
            _help.LinkClicked += (s, e) => _selected?.OnHelpClicked();
            UpdateChrome();
        }

        public event CancelEventHandler Cancelling;
        public event EventHandler Finished;
        public event EventHandler SelectedPageChanged;

        public WizardPageCollection Pages { get; }

        public WizardPage SelectedPage => _selected;

        public string Title { get => _titleText; set { _titleText = value; UpdateChrome(); } }
        public Icon TitleIcon
        {
            get => _titleIcon;
            set
            {
                _titleIcon = value;
                _icon.Image = value?.ToBitmap();
                _icon.Visible = value != null;
            }
        }

        public string FinishButtonText { get => _finishText; set { _finishText = value; UpdateChrome(); } }
        public string CancelButtonText { get => _cancelText; set { _cancelText = value; UpdateChrome(); } }
        public bool SuppressParentFormCaptionSync { get => _suppressCaptionSync; set { _suppressCaptionSync = value; UpdateChrome(); } }

        public void BeginInit() => _initializing = true;

        public void EndInit()
        {
            _initializing = false;
            HookForm();
        }

        /// <summary>Commits the current page and enters the next one, or finishes on a finish page.</summary>
        public void NextPage()
        {
            if (!Start() || !CommitSelected()) return;
            WizardPage next = Following(_selected);
            if (next == null)
                Run(() => Finished?.Invoke(this, EventArgs.Empty));
            else
                EnterPage(next, true);
        }

        /// <summary>Enters page, after committing the current page unless skipCommit.</summary>
        public void NextPage(WizardPage page, bool skipCommit)
        {
            if (!Start() || (!skipCommit && !CommitSelected())) return;
            EnterPage(page, true);
        }

        /// <summary>Rolls the current page back and returns to the page it was entered from.</summary>
        public void PreviousPage()
        {
            if (_selected == null || _history.Count == 0) return;
            var e = new WizardPageConfirmEventArgs();
            Run(() => _selected.OnRollback(e));
            if (e.Cancel || _history.Count == 0) return;
            EnterPage(_history.Pop(), false);
        }

        internal void Attach(WizardPage page)
        {
            page.Owner = this;
            page.Visible = Pages.Count == 1;
            _body.Controls.Add(page);
        }

        private WizardPage Following(WizardPage page)
        {
            if (page.IsFinishPage) return null;
            int i = Pages.IndexOf(page);
            return page.NextPage ?? (i >= 0 && i + 1 < Pages.Count ? Pages[i + 1] : null);
        }

        /// <summary>Enters the first page if no page has been entered yet; false when there is none.</summary>
        private bool Start()
        {
            if (_selected == null && Pages.Count > 0) EnterPage(Pages[0], true);
            return _selected != null;
        }

        private bool CommitSelected()
        {
            var e = new WizardPageConfirmEventArgs();
            WizardPage page = _selected;
            Run(() => page.OnCommit(e));
            return !e.Cancel && _selected == page;
        }

        private void EnterPage(WizardPage page, bool forward)
        {
            WizardPage from = _selected;
            if (forward && from != null) _history.Push(from);
            SelectPage(page);
            var e = new WizardPageInitEventArgs(from);
            Run(() => page.OnInitialize(e));
            if (!e.Cancel || _selected != page || from == null) return;
            if (forward) _history.Pop(); else _history.Push(page);
            SelectPage(from);
        }

        private void SelectPage(WizardPage page)
        {
            if (_selected != null && _selected != page) _selected.Visible = false;
            _selected = page;
            page.Visible = true;
            page.BringToFront();
            UpdateChrome();
            SelectedPageChanged?.Invoke(this, EventArgs.Empty);
        }

        private void Cancel()
        {
            var e = new CancelEventArgs();
            Cancelling?.Invoke(this, e);
            if (e.Cancel) return;
            _selected?.OnRollback(new WizardPageConfirmEventArgs());
            Form form = FindForm();
            if (_running == 0 && form != null && !form.IsDisposed) form.Close();
        }

        private void Run(Action raise)
        {
            _running++;
            try { raise(); }
            finally { _running--; }
        }

        internal void UpdateChrome()
        {
            _title.Text = _titleText;
            _pageText.Text = _selected?.Text;
            _help.Text = _selected?.HelpText;
            _help.Visible = !string.IsNullOrEmpty(_selected?.HelpText);
            _back.Enabled = _selected != null && _selected.AllowBack && _history.Count > 0;
            _next.Enabled = _selected == null || _selected.AllowNext;
            _next.Text = _selected != null && Following(_selected) == null ? _finishText : "Next >";
            _cancel.Enabled = _selected == null || _selected.AllowCancel;
            _cancel.Visible = _selected == null || _selected.ShowCancel;
            _cancel.Text = _cancelText;
            if (_form != null && !_suppressCaptionSync && _titleText != null) _form.Text = _titleText;
        }

        protected override void OnParentChanged(EventArgs e)
        {
            base.OnParentChanged(e);
            if (!_initializing) HookForm();
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            HookForm();
        }

        /// <summary>
        /// Subscribes to the form's Load, re-subscribing when the handle is created so that the
        /// first page is entered after the form's own Load handlers.
        /// </summary>
        private void HookForm()
        {
            if (_form != null) _form.Load -= FormLoad;
            _form = FindForm();
            if (_form == null) return;
            _form.Load += FormLoad;
            UpdateChrome();
        }

        private void FormLoad(object sender, EventArgs e) => Start();
    }
}
