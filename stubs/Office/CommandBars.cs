// Stand-in for Office's command bars (office.dll, Microsoft.Office.Core): the bars, controls and
// their events that 035's Word add-in builds. Office draws no bar here; the objects keep what is
// set on them and Execute raises a control's event as a click would.
using System.Collections;
using System.Collections.Generic;

namespace Microsoft.Office.Core
{
	public enum MsoBarPosition { msoBarLeft = 0, msoBarTop = 1, msoBarRight = 2, msoBarBottom = 3, msoBarFloating = 4, msoBarPopup = 5, msoBarMenuBar = 6 }
	public enum MsoControlType { msoControlCustom = 0, msoControlButton = 1, msoControlEdit = 2, msoControlDropdown = 3, msoControlComboBox = 4, msoControlPopup = 10 }
	public enum MsoButtonStyle { msoButtonAutomatic = 0, msoButtonIcon = 1, msoButtonCaption = 2, msoButtonIconAndCaption = 3 }
	public enum MsoComboStyle { msoComboNormal = 0, msoComboLabel = 1 }
	public enum MsoButtonState { msoButtonUp = 0, msoButtonDown = -1, msoButtonMixed = 2 }

	public delegate void _CommandBarButtonEvents_ClickEventHandler(CommandBarButton Ctrl, ref bool CancelDefault);
	public delegate void _CommandBarComboBoxEvents_ChangeEventHandler(CommandBarComboBox Ctrl);

	public class CommandBars : IEnumerable
	{
		private readonly List<CommandBar> _bars = new List<CommandBar>();
		/// <summary>
		/// Position, MenuBar and Temporary are ignored: the bar only takes its name and is appended
		/// to the list, whereas Office docks a new bar at the given Position.
		/// </summary>
		public CommandBar Add(object Name, object Position, object MenuBar, object Temporary)
		{
			CommandBar bar = new CommandBar(this);
			bar.Name = Name as string;
			_bars.Add(bar);
			return bar;
		}
		internal void Remove(CommandBar bar) { _bars.Remove(bar); }
		public int Count { get { return _bars.Count; } }
		public IEnumerator GetEnumerator() { return _bars.ToArray().GetEnumerator(); }
	}

	public class CommandBar
	{
		private readonly CommandBars _owner;
		internal CommandBar(CommandBars owner) { _owner = owner; Controls = new CommandBarControls(); }
		public string Name { get; set; }
		public bool Visible { get; set; }
		public CommandBarControls Controls { get; private set; }
		public void Delete() { _owner.Remove(this); }
	}

	public class CommandBarControls : IEnumerable
	{
		private readonly List<CommandBarControl> _controls = new List<CommandBarControl>();
		public CommandBarControl Add(object Type, object Id, object Parameter, object Before, object Temporary)
		{
			CommandBarControl control;
			// Before is ignored and every control is appended at the end, whereas Office inserts
			// it ahead of the control numbered Before; msoControlEdit falls through to a button
			// here, whereas Office gives a CommandBarComboBox for an edit box.
			switch (Type is MsoControlType ? (MsoControlType)Type : MsoControlType.msoControlButton)
			{
				case MsoControlType.msoControlPopup: control = new CommandBarPopup(); break;
				case MsoControlType.msoControlDropdown:
				case MsoControlType.msoControlComboBox: control = new CommandBarComboBox(); break;
				default: control = new CommandBarButton(); break;
			}
			control.Parent = this;
			_controls.Add(control);
			return control;
		}
		internal void Remove(CommandBarControl control) { _controls.Remove(control); }
		public int Count { get { return _controls.Count; } }
		public IEnumerator GetEnumerator() { return _controls.ToArray().GetEnumerator(); }
	}

	public abstract class CommandBarControl
	{
		internal CommandBarControls Parent;
		public string Tag { get; set; }
		public string Caption { get; set; }
		public string TooltipText { get; set; }
		public string OnAction { get; set; }
		public bool BeginGroup { get; set; }
		public bool Visible { get; set; } = true;
		public int Width { get; set; }
		public void Delete() { Parent.Remove(this); }
		/// <summary>Raises the control's event as a user's click or choice would.</summary>
		public abstract void Execute();
	}

	public interface _CommandBarButton { string Tag { get; set; } }
	public interface _CommandBarComboBox { string Text { get; set; } }

	public class CommandBarButton : CommandBarControl, _CommandBarButton
	{
		public MsoButtonStyle Style { get; set; }
		public MsoButtonState State { get; set; }
		public event _CommandBarButtonEvents_ClickEventHandler Click;
		/// <summary>Office would take the button face from the clipboard; no face is drawn here.</summary>
		public void PasteFace() { }
		public override void Execute()
		{
			bool cancel = false;
			if (Click != null) Click(this, ref cancel);
		}
	}

	public class CommandBarPopup : CommandBarControl
	{
		private readonly CommandBarControls _controls = new CommandBarControls();
		public CommandBarControls Controls { get { return _controls; } }
		public override void Execute() { }
	}

	public class CommandBarComboBox : CommandBarControl, _CommandBarComboBox
	{
		private readonly List<string> _items = new List<string>();
		public MsoComboStyle Style { get; set; }
		public int DropDownWidth { get; set; }
		public string Text { get; set; }
		public event _CommandBarComboBoxEvents_ChangeEventHandler Change;
		public void AddItem(string Text, object Index)
		{
			if (Index is int && (int)Index >= 1 && (int)Index <= _items.Count) _items.Insert((int)Index - 1, Text);
			else _items.Add(Text);
		}
		public int ListCount { get { return _items.Count; } }
		public override void Execute() { if (Change != null) Change(this); }
	}
}
