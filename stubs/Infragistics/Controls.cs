// Stand-in for the Infragistics WinForms controls, a commercial library that no registry serves.
// Written from the gateway's calls alone (002_TCPSerial/src: frmMain and modMain): plain WinForms
// controls with only the members the gateway uses. Properties that only style are kept as plain
// values.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win
{
	public enum EmbeddableElementDisplayStyle { Default, Standard, OfficeXP }
	public enum DropDownStyle { Default, DropDown, DropDownList }
	public enum HAlign { Default, Left, Center, Right }
	public enum ShowInkButton { Default, Always, Never }
	public enum ButtonDisplayStyle { Always, Never, OnMouseEnter }

	public class FontData
	{
		private readonly Appearance owner;
		private string boldAsString;

		internal FontData(Appearance owner)
		{
			this.owner = owner;
		}

		/// <summary>
		/// "True" makes the text bold.
		/// </summary>
		public string BoldAsString
		{
			get { return boldAsString; }
			set { boldAsString = value; owner.OnChanged(); }
		}

		internal bool Bold { get { return string.Equals(boldAsString, "True", StringComparison.OrdinalIgnoreCase); } }
	}

	/// <summary>
	/// How an element looks; the control that shows it follows every change.
	/// </summary>
	public class Appearance
	{
		private Color foreColor;
		private Image image;
		private HAlign textHAlign;

		public Appearance()
		{
			FontData = new FontData(this);
		}

		internal event EventHandler Changed;

		public FontData FontData { get; private set; }

		public Color ForeColor
		{
			get { return foreColor; }
			set { foreColor = value; OnChanged(); }
		}

		public Image Image
		{
			get { return image; }
			set { image = value; OnChanged(); }
		}

		public HAlign TextHAlign
		{
			get { return textHAlign; }
			set { textHAlign = value; OnChanged(); }
		}

		internal HorizontalAlignment Alignment
		{
			get { return textHAlign == HAlign.Center ? HorizontalAlignment.Center : textHAlign == HAlign.Right ? HorizontalAlignment.Right : HorizontalAlignment.Left; }
		}

		internal void OnChanged()
		{
			EventHandler handler = Changed;
			if (handler != null)
				handler(this, EventArgs.Empty);
		}
	}

	/// <summary>
	/// An entry of a list: the value it stands for and the text shown.
	/// </summary>
	public class ValueListItem
	{
		public object DataValue { get; set; }
		public string DisplayText { get; set; }

		public override string ToString()
		{
			return DisplayText ?? Convert.ToString(DataValue);
		}

		/// <summary>
		/// The same value, or the same text in any case, as a name typed by a user.
		/// </summary>
		internal bool Matches(object value)
		{
			return Equals(DataValue, value) ||
				(value != null && string.Equals(Convert.ToString(DataValue), Convert.ToString(value), StringComparison.OrdinalIgnoreCase));
		}
	}

	public class ValueListItemsCollection : IEnumerable
	{
		private readonly IList items;
		private readonly Action changed;

		internal ValueListItemsCollection(IList items, Action changed)
		{
			this.items = items;
			this.changed = changed;
		}

		public int Count { get { return items.Count; } }

		public ValueListItem this[int index] { get { return (ValueListItem)items[index]; } }

		public ValueListItem Add(ValueListItem item)
		{
			items.Add(item);
			changed();
			return item;
		}

		public ValueListItem Add(object dataValue, string displayText)
		{
			return Add(new ValueListItem { DataValue = dataValue, DisplayText = displayText });
		}

		public void Clear()
		{
			items.Clear();
			changed();
		}

		public IEnumerator GetEnumerator()
		{
			return items.GetEnumerator();
		}

		internal int IndexOf(object dataValue)
		{
			for (int i = 0; i < items.Count; i++)
				if (this[i].Matches(dataValue))
					return i;
			return -1;
		}
	}
}

namespace Infragistics.Win.Misc
{
	public class UltraButton : Button
	{
		public bool HotTracking { get; set; }
	}
}

namespace Infragistics.Win.UltraWinMaskedEdit
{
	public enum MaskMode { Raw, IncludeLiterals, IncludeLiteralsWithPadding }
}

namespace Infragistics.Win.UltraWinEditors
{
	using Infragistics.Win.UltraWinMaskedEdit;

	/// <summary>
	/// A text box whose Value is its text.
	/// </summary>
	public class UltraTextEditor : TextBox, ISupportInitialize
	{
		private Appearance appearance;

		public event EventHandler ValueChanged;

		public EmbeddableElementDisplayStyle DisplayStyle { get; set; }

		public Appearance Appearance
		{
			get { return appearance; }
			set { appearance = value; TextAlign = value.Alignment; }
		}

		public virtual object Value
		{
			get { return Text; }
			set { Text = Convert.ToString(value); }
		}

		protected override void OnTextChanged(EventArgs e)
		{
			base.OnTextChanged(e);
			EventHandler handler = ValueChanged;
			if (handler != null)
				handler(this, e);
		}

		void ISupportInitialize.BeginInit() { }
		void ISupportInitialize.EndInit() { }
	}

	public class ValidationErrorEventArgs : EventArgs
	{
		internal ValidationErrorEventArgs(object lastValidValue)
		{
			LastValidValue = lastValidValue;
		}

		public object LastValidValue { get; private set; }
		public bool Beep { get; set; }
	}

	public delegate void ValidationErrorEventHandler(object sender, ValidationErrorEventArgs e);

	/// <summary>
	/// A whole-number editor from MinValue to MaxValue. Typed text out of that range raises
	/// ValidationError when the editor is left, and the last valid value comes back unless a
	/// handler set a valid one.
	/// </summary>
	public class UltraNumericEditor : UltraTextEditor
	{
		private object lastValidValue;

		public UltraNumericEditor()
		{
			Value = 0;
		}

		public event ValidationErrorEventHandler ValidationError;

		public int MinValue { get; set; }
		public int MaxValue { get; set; }
		public MaskMode MaskClipMode { get; set; }
		public MaskMode MaskDisplayMode { get; set; }
		public char PromptChar { get; set; }
		public ShowInkButton ShowInkButton { get; set; }
		public ButtonDisplayStyle SpinButtonDisplayStyle { get; set; }

		/// <summary>
		/// "n" for each digit.
		/// </summary>
		public string MaskInput
		{
			get { return new string('n', MaxLength); }
			set { MaxLength = value.Length; }
		}

		/// <summary>
		/// The number shown, or null when the text is not a number.
		/// </summary>
		public override object Value
		{
			get
			{
				int number;
				return int.TryParse(Text.Trim(), out number) ? (object)number : null;
			}
			set { Text = Convert.ToString(value); }
		}

		private bool IsValid
		{
			get
			{
				object value = Value;
				return value != null && (int)value >= MinValue && (int)value <= MaxValue;
			}
		}

		protected override void OnTextChanged(EventArgs e)
		{
			if (IsValid)
				lastValidValue = Value;
			base.OnTextChanged(e);
		}

		protected override void OnValidating(CancelEventArgs e)
		{
			base.OnValidating(e);
			if (IsValid)
				return;
			ValidationErrorEventArgs args = new ValidationErrorEventArgs(lastValidValue);
			ValidationErrorEventHandler handler = ValidationError;
			if (handler != null)
				handler(this, args);
			if (args.Beep)
				System.Media.SystemSounds.Beep.Play();
			if (!IsValid)
				Value = lastValidValue;
		}
	}

	public class UltraCheckEditor : CheckBox
	{
	}

	/// <summary>
	/// A drop-down list of ValueListItems. Value is the DataValue of the selected item or, in
	/// DropDown style, the text typed over it; setting it selects the item with that DataValue, or
	/// types the value when no item has it.
	/// </summary>
	public class UltraComboEditor : ComboBox, ISupportInitialize
	{
		private readonly ValueListItemsCollection items;
		private bool typed;

		public UltraComboEditor()
		{
			items = new ValueListItemsCollection(base.Items, delegate { });
		}

		public event EventHandler SelectionChanged;
		public event EventHandler ValueChanged;

		public EmbeddableElementDisplayStyle DisplayStyle { get; set; }

		public new ValueListItemsCollection Items { get { return items; } }

		public new DropDownStyle DropDownStyle
		{
			get { return base.DropDownStyle == ComboBoxStyle.DropDownList ? DropDownStyle.DropDownList : DropDownStyle.DropDown; }
			set { base.DropDownStyle = value == DropDownStyle.DropDownList ? ComboBoxStyle.DropDownList : ComboBoxStyle.DropDown; }
		}

		public object Value
		{
			get
			{
				ValueListItem item = SelectedItem as ValueListItem;
				if (DropDownStyle == DropDownStyle.DropDownList || (item != null && !typed))
					return item == null ? null : item.DataValue;
				return Text;
			}
			set
			{
				int index = items.IndexOf(value);
				if (index >= 0 || DropDownStyle == DropDownStyle.DropDownList)
				{
					SelectedIndex = index;
					typed = false;
					if (index >= 0)
						Text = items[index].ToString();
				}
				else
				{
					Text = Convert.ToString(value);
					typed = true;
				}
			}
		}

		/// <summary>
		/// The text of the selected item.
		/// </summary>
		public new string SelectedText
		{
			get { return SelectedItem != null ? SelectedItem.ToString() : Text; }
		}

		protected override void OnSelectedIndexChanged(EventArgs e)
		{
			typed = false;
			base.OnSelectedIndexChanged(e);
			Raise(SelectionChanged);
			Raise(ValueChanged);
		}

		/// <summary>
		/// Text the user types counts as the value until an item is chosen.
		/// </summary>
		protected override void OnTextChanged(EventArgs e)
		{
			if (Focused)
				typed = true;
			base.OnTextChanged(e);
			if (typed || SelectedIndex < 0)
				Raise(ValueChanged);
		}

		private void Raise(EventHandler handler)
		{
			if (handler != null)
				handler(this, EventArgs.Empty);
		}

		void ISupportInitialize.BeginInit() { }
		void ISupportInitialize.EndInit() { }
	}

	/// <summary>
	/// A set of option buttons, one for each item; CheckedIndex is the one checked.
	/// </summary>
	public class UltraOptionSet : Panel, ISupportInitialize
	{
		private readonly List<ValueListItem> list = new List<ValueListItem>();
		private readonly ValueListItemsCollection items;
		private int checkedIndex = -1;
		private bool initializing, changedWhileInitializing;

		public UltraOptionSet()
		{
			items = new ValueListItemsCollection(list, Rebuild);
		}

		public event EventHandler ValueChanged;

		public ValueListItemsCollection Items { get { return items; } }
		public bool FlatMode { get; set; }
		public Appearance ItemAppearance { get; set; }
		public Point ItemOrigin { get; set; }
		public int ItemSpacingHorizontal { get; set; }
		public int ItemSpacingVertical { get; set; }
		public int TextIndentation { get; set; }

		public int CheckedIndex
		{
			get { return checkedIndex; }
			set
			{
				if (value == checkedIndex)
					return;
				checkedIndex = value;
				for (int i = 0; i < Controls.Count; i++)
					((RadioButton)Controls[i]).Checked = i == value;
				if (initializing)
					changedWhileInitializing = true;
				else
					OnValueChanged();
			}
		}

		private void OnValueChanged()
		{
			EventHandler handler = ValueChanged;
			if (handler != null)
				handler(this, EventArgs.Empty);
		}

		private void Rebuild()
		{
			Controls.Clear();
			int top = ItemOrigin.Y;
			for (int i = 0; i < list.Count; i++)
			{
				RadioButton button = new RadioButton();
				button.AutoSize = true;
				button.Text = list[i].ToString();
				button.Location = new Point(ItemOrigin.X, top);
				button.Checked = i == checkedIndex;
				int index = i;
				button.CheckedChanged += delegate
				{
					if (button.Checked)
						CheckedIndex = index;
				};
				Controls.Add(button);
				top += button.PreferredSize.Height + ItemSpacingVertical;
			}
		}

		/// <summary>
		/// A change made while the form initializes the set is raised once that is done.
		/// </summary>
		void ISupportInitialize.BeginInit()
		{
			initializing = true;
		}

		void ISupportInitialize.EndInit()
		{
			initializing = false;
			if (changedWhileInitializing)
				OnValueChanged();
			changedWhileInitializing = false;
		}
	}
}

namespace Infragistics.Win.UltraWinTabControl
{
	public enum ViewStyle { Standard }

	public class UltraTabPageControl : TabPage
	{
	}

	/// <summary>
	/// Holds controls shown on every tab; the gateway puts none there.
	/// </summary>
	public class UltraTabSharedControlsPage : Panel
	{
	}

	/// <summary>
	/// A tab, shown with the page set in TabPage while Visible.
	/// </summary>
	public class UltraTab
	{
		private string text;
		private bool visible = true;

		internal UltraTabControl Owner { get; set; }

		public string Key { get; set; }
		public UltraTabPageControl TabPage { get; set; }

		public string Text
		{
			get { return text; }
			set
			{
				text = value;
				if (TabPage != null)
					TabPage.Text = value;
			}
		}

		public bool Visible
		{
			get { return visible; }
			set
			{
				visible = value;
				if (Owner != null)
					Owner.ShowTabs();
			}
		}
	}

	public class UltraTabsCollection
	{
		private readonly List<UltraTab> tabs = new List<UltraTab>();
		private readonly UltraTabControl owner;

		internal UltraTabsCollection(UltraTabControl owner)
		{
			this.owner = owner;
		}

		public UltraTab this[int index] { get { return tabs[index]; } }

		public UltraTab this[string key] { get { return tabs.Find(t => t.Key == key); } }

		public int Count { get { return tabs.Count; } }

		public void AddRange(UltraTab[] added)
		{
			foreach (UltraTab tab in added)
			{
				tab.Owner = owner;
				tab.TabPage.Text = tab.Text;
				tabs.Add(tab);
			}
			owner.ShowTabs();
		}
	}

	public class UltraTabControl : TabControl, ISupportInitialize
	{
		public UltraTabControl()
		{
			Tabs = new UltraTabsCollection(this);
		}

		public UltraTabsCollection Tabs { get; private set; }
		public UltraTabSharedControlsPage SharedControlsPage { get; set; }
		public ViewStyle ViewStyle { get; set; }

		protected override Control.ControlCollection CreateControlsInstance()
		{
			return new PageCollection(this);
		}

		/// <summary>
		/// Shows the pages of the visible tabs, in their order.
		/// </summary>
		internal void ShowTabs()
		{
			TabPage selected = SelectedTab;
			int position = 0;
			for (int i = 0; i < Tabs.Count; i++)
			{
				UltraTab tab = Tabs[i];
				bool shown = TabPages.Contains(tab.TabPage);
				if (tab.Visible && !shown)
					TabPages.Insert(position, tab.TabPage);
				else if (!tab.Visible && shown)
					TabPages.Remove(tab.TabPage);
				if (tab.Visible)
					position++;
			}
			// The selected tab stays selected, with its own page, whichever others come or go; when
			// it went itself, the tab now in its place shows its page.
			if (selected == null)
				return;
			if (TabPages.Contains(selected))
				SelectedTab = selected;
			else if (SelectedTab != null)
			{
				int index = SelectedIndex;
				SelectedIndex = -1;
				SelectedIndex = index;
			}
		}

		/// <summary>
		/// Scales the pages of hidden tabs too, which are out of TabPages while the form scales.
		/// </summary>
		protected override void ScaleCore(float dx, float dy)
		{
			base.ScaleCore(dx, dy);
			for (int i = 0; i < Tabs.Count; i++)
				if (!TabPages.Contains(Tabs[i].TabPage))
					Tabs[i].TabPage.Scale(dx, dy);
		}

		void ISupportInitialize.BeginInit() { }
		void ISupportInitialize.EndInit() { }

		/// <summary>
		/// Takes the shared controls page without making it a tab.
		/// </summary>
		private class PageCollection : TabControl.ControlCollection
		{
			public PageCollection(TabControl owner) : base(owner)
			{
			}

			public override void Add(Control value)
			{
				if (!(value is UltraTabSharedControlsPage))
					base.Add(value);
			}
		}
	}
}

namespace Infragistics.Win.UltraWinStatusBar
{
	public enum PanelSizingMode { Adjustable, Automatic, Fixed, Spring }

	/// <summary>
	/// A status bar panel, found by Key; it shows its Text and Appearance.
	/// </summary>
	public class UltraStatusPanel
	{
		private Appearance appearance;

		public UltraStatusPanel()
		{
			Label = new ToolStripStatusLabel();
			Label.TextImageRelation = TextImageRelation.ImageBeforeText;
		}

		internal ToolStripStatusLabel Label { get; private set; }

		public string Key { get; set; }
		public PanelSizingMode SizingMode { get; set; }

		public string Text
		{
			get { return Label.Text; }
			set { Label.Text = value; }
		}

		public bool Visible
		{
			get { return Label.Available; }
			set
			{
				Label.Available = value;
				// Drawn at once, not at the next change of another panel.
				if (Label.Owner != null)
					Label.Owner.PerformLayout();
			}
		}

		public Appearance Appearance
		{
			get
			{
				if (appearance == null)
					Appearance = new Appearance();
				return appearance;
			}
			set
			{
				appearance = value;
				appearance.Changed += delegate { ApplyAppearance(); };
				ApplyAppearance();
			}
		}

		private void ApplyAppearance()
		{
			Label.ForeColor = appearance.ForeColor.IsEmpty ? SystemColors.ControlText : appearance.ForeColor;
			Label.Image = appearance.Image;
			Label.Font = new Font(Label.Font, appearance.FontData.Bold ? FontStyle.Bold : FontStyle.Regular);
		}
	}

	public class UltraStatusPanelsCollection
	{
		private readonly List<UltraStatusPanel> panels = new List<UltraStatusPanel>();
		private readonly UltraStatusBar owner;

		internal UltraStatusPanelsCollection(UltraStatusBar owner)
		{
			this.owner = owner;
		}

		public UltraStatusPanel this[int index] { get { return panels[index]; } }

		public UltraStatusPanel this[string key] { get { return panels.Find(p => p.Key == key); } }

		public void AddRange(UltraStatusPanel[] added)
		{
			foreach (UltraStatusPanel panel in added)
			{
				panels.Add(panel);
				owner.Items.Add(panel.Label);
			}
		}
	}

	public class UltraStatusBar : StatusStrip
	{
		public UltraStatusBar()
		{
			Panels = new UltraStatusPanelsCollection(this);
		}

		public UltraStatusPanelsCollection Panels { get; private set; }
	}
}
