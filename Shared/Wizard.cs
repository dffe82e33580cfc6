using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace QuataRo.Shared.Components.WizardBuilder
{
    /// <summary>A page button's visibility: Default shows it, True and False set it.</summary>
    public enum enumOverrideBoolean { Default, True, False }

    /// <summary>Standard pages sit on the dialog colour; Custom pages (welcome, finish) on the window colour.</summary>
    public enum WizardPageStyle { Standard, Custom }

    /// <summary>One page of a Wizard, with the buttons it shows and where Back and Next lead.</summary>
    public class WizardPage : Panel
    {
        private WizardPageStyle style;

        public enumOverrideBoolean BackVisible { get; set; }
        public enumOverrideBoolean NextVisible { get; set; }
        public enumOverrideBoolean CancelVisible { get; set; }
        /// <summary>Where Next leads; null means the page after this one in Pages.</summary>
        public WizardPage NextPage { get; set; }
        /// <summary>Where Back leads; null means the page before this one in Pages.</summary>
        public WizardPage PreviousPage { get; set; }

        public WizardPageStyle Style
        {
            get { return style; }
            set { style = value; BackColor = value == WizardPageStyle.Custom ? SystemColors.Window : SystemColors.Control; }
        }
    }

    /// <summary>Shows one of its pages at a time above Back, Next and Cancel; every move raises BeforeSwitchPages, which may cancel it, then AfterSwitchPages.</summary>
    public class Wizard : UserControl
    {
        public class BeforeSwitchPagesEventArgs : CancelEventArgs
        {
            public WizardPage OldPage, NewPage;
            public int OldIndex, NewIndex;
        }

        public class AfterSwitchPagesEventArgs : EventArgs
        {
            public WizardPage OldPage, NewPage;
            public int OldIndex, NewIndex;
        }

        public delegate void BeforeSwitchPagesEventHandler(object sender, BeforeSwitchPagesEventArgs e);
        public delegate void AfterSwitchPagesEventHandler(object sender, AfterSwitchPagesEventArgs e);

        public event BeforeSwitchPagesEventHandler BeforeSwitchPages;
        public event AfterSwitchPagesEventHandler AfterSwitchPages;

        public readonly List<WizardPage> Pages = new List<WizardPage>();
        private readonly Button buttonBack = new Button { Text = "< Back" };
        public readonly Button buttonNext = new Button { Text = "Next >" };
        private readonly Button buttonCancel = new Button { Text = "Cancel" };
        private WizardPage current;

        public Wizard()
        {
            Dock = DockStyle.Fill;
            FlowLayoutPanel bar = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 40, FlowDirection = FlowDirection.RightToLeft, Padding = new Padding(4, 6, 4, 0) };
            bar.Controls.AddRange(new Control[] { buttonCancel, buttonNext, buttonBack });
            Controls.Add(bar);
            buttonBack.Click += (s, e) => Move(-1, current.PreviousPage);
            buttonNext.Click += (s, e) => Move(1, current.NextPage);
            buttonCancel.Click += (s, e) =>
            {
                Form form = FindForm();
                if (form == null) return;
                form.DialogResult = DialogResult.Cancel;
                form.Close();
            };
        }

        public bool NextEnabled
        {
            get { return buttonNext.Enabled; }
            set { buttonNext.Enabled = value; }
        }

        /// <summary>Shows the page unless a BeforeSwitchPages handler cancels the move.</summary>
        public void ActivatePage(WizardPage page)
        {
            var before = new BeforeSwitchPagesEventArgs { OldPage = current, NewPage = page, OldIndex = Pages.IndexOf(current), NewIndex = Pages.IndexOf(page) };
            BeforeSwitchPages?.Invoke(this, before);
            if (before.Cancel) return;
            current = page;
            foreach (WizardPage p in Pages) p.Visible = p == page;
            buttonBack.Visible = page.BackVisible != enumOverrideBoolean.False;
            buttonNext.Visible = page.NextVisible != enumOverrideBoolean.False;
            buttonCancel.Visible = page.CancelVisible != enumOverrideBoolean.False;
            AfterSwitchPages?.Invoke(this, new AfterSwitchPagesEventArgs { OldPage = before.OldPage, NewPage = page, OldIndex = before.OldIndex, NewIndex = before.NewIndex });
        }

        private void Move(int step, WizardPage target)
        {
            int index = Pages.IndexOf(current) + step;
            if (target == null && index >= 0 && index < Pages.Count) target = Pages[index];
            if (target != null) ActivatePage(target);
        }

        /// <summary>A page added fills what the button bar leaves and stays hidden until activated.</summary>
        protected override void OnControlAdded(ControlEventArgs e)
        {
            base.OnControlAdded(e);
            if (!(e.Control is WizardPage)) return;
            e.Control.Dock = DockStyle.Fill;
            e.Control.Visible = e.Control == current;
            e.Control.BringToFront();
        }
    }
}
